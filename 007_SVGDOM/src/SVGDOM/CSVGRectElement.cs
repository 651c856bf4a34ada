/*
 * Represents an SVG rect element whose x, y, width, height and corner radii rx, ry are animated
 * lengths. Load-time attributes fill the base values, node changes fill the animated values, and
 * Reset copies base to animated. Drawing, hit testing, the bounding box and the cached
 * GraphicsPath read the animated values. A node change or Reset disposes the cached path and
 * recomputes the bounding box, which is widened by the stroke width. Drawing uses a plain
 * rectangle when both radii are zero and a path of lines and arcs otherwise.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Xml;
using SVGDOM.Extended;
using SVGDOM.Internal;
using DOM;
using System.Threading;
namespace SVGDOM
{
	/// <summary>
	/// Summary description for CSVGRectElement.
	/// </summary>
	internal class CSVGRectElement : CSVGVisibleShape, ISvgRectElement, MouseEvents, ICachedPath
	{
		private ISvgAnimatedLength _height;
		private ISvgAnimatedLength _rx;
		private ISvgAnimatedLength _ry;
		private ISvgAnimatedLength _width;
		private ISvgAnimatedLength _x;
		private ISvgAnimatedLength _y;

        /// <summary>
        /// Held by AssembledPath while building the cached path and by LoadValueOnNodeChange while
        /// discarding it.
        /// </summary>
        internal Mutex mutexPointInElem;

        private GraphicsPath _graphicspath = null;

		public CSVGRectElement(string prefix, string localName, string namespaceURI, XmlDocument doc) : base(prefix, localName, namespaceURI, doc)
		{

            mutexPointInElem = new Mutex();

			_x = new CSVGAnimatedLength(_ownerSVGElement, SVGOrientation.SVG_ORIENTATION_X);
			_y = new CSVGAnimatedLength(_ownerSVGElement, SVGOrientation.SVG_ORIENTATION_Y);
			_width = new CSVGAnimatedLength(_ownerSVGElement, SVGOrientation.SVG_ORIENTATION_X);
			_height = new CSVGAnimatedLength(_ownerSVGElement, SVGOrientation.SVG_ORIENTATION_Y);
			_rx = new CSVGAnimatedLength(_ownerSVGElement, SVGOrientation.SVG_ORIENTATION_X);
			_ry = new CSVGAnimatedLength(_ownerSVGElement, SVGOrientation.SVG_ORIENTATION_Y);
		}
        
        /// <summary>
        /// The cached path is always a plain rectangle from the animated x, y, width and height; rx
        /// and ry are not part of it. It is built on first access and kept until a node change or
        /// Reset disposes it.
        /// </summary>
        public GraphicsPath AssembledPath
        {
            get
            {
                this.mutexPointInElem.WaitOne();
                try
                {
                    if (this._graphicspath == null)
                    {
                        this._graphicspath = new GraphicsPath();
                        this._graphicspath.AddRectangle(new RectangleF(
                            this.x.animVal.value,
                            this.y.animVal.value,
                            this.width.animVal.value,
                            this.height.animVal.value
                        ));
                    }
                }
                finally
                {
                    this.mutexPointInElem.ReleaseMutex();
                }
                return this._graphicspath;
            }
        }

		internal override bool GetRuntimeProperty(string propertyName, ref string propertyValue)
		{
			// A name the base class resolves is answered there; only unresolved names reach this
			// switch.
			if (!base.GetRuntimeProperty (propertyName, ref propertyValue)) 	 
			{ 	 
				switch (propertyName)
				{
					case "x":
						// float.ToString() formats with the thread's current culture, so the
						// decimal separator follows that culture.
						propertyValue = _x.animVal.value.ToString();
						break;
					case "y":
						propertyValue = _y.animVal.value.ToString();
						break;
					case "width":
						propertyValue = _width.animVal.value.ToString();
						break;
					case "height":
						propertyValue = _height.animVal.value.ToString();
						break;
					case "rx":
						propertyValue = _rx.animVal.value.ToString();
						break;
					case "ry":
						propertyValue = _ry.animVal.value.ToString();
						break;
					// Unknown names return false so the caller can tell them from handled ones.
					default:
						return false;
				}
			}
			return true;
		}

		internal override SVGResult LoadSVGElementFromXMLNode(string attrName, String attrValue)
		{
			try
			{
				switch (attrName)
				{
					case "x" :
						// Any exception from the length's string setter is caught below and
						// returned as SVGResult.Exception, with LastException set.
						_x.baseVal.valueAsString = attrValue;
						break;
					case "y" :
						_y.baseVal.valueAsString = attrValue;
						break;
					case "width" :
						_width.baseVal.valueAsString = attrValue;
						break;
					case "height" :
						_height.baseVal.valueAsString = attrValue;
						break;
					case "rx" :
						_rx.baseVal.valueAsString = attrValue;
						break;
					case "ry" :
						_ry.baseVal.valueAsString = attrValue;
						break;
					default :
						return base.LoadSVGElementFromXMLNode(attrName, attrValue);
				}
			}
			catch (Exception ex)
			{
				this.LastException = ex;
				return SVGResult.Exception;
			}
			return SVGResult.OK;
		}

		internal override bool LoadValueOnNodeChange(string attributeName, string attributeValue)
		{
			// Base handling runs first for every attribute. The switch then updates only the
			// animated value and leaves the base value for Reset.
			base.LoadValueOnNodeChange(attributeName, attributeValue); 	 
			switch (attributeName) 	 
			{ 	 
				case "x" :    
					_x.animVal.valueAsString = attributeValue;
					break;    
				case "y" :    
					_y.animVal.valueAsString = attributeValue;
					break;    
				case "width" :    
					_width.animVal.valueAsString = attributeValue;
					break;    
				case "height" :    
					_height.animVal.valueAsString = attributeValue;
					break;    
				case "rx" :    
					_rx.animVal.valueAsString = attributeValue;
					break;    
				case "ry" :    
					_ry.animVal.valueAsString = attributeValue;
					break;    
			} 
            // The cached path is dropped so it is rebuilt from the changed values.
            this.mutexPointInElem.WaitOne();
            try
            {
                if (this._graphicspath != null)
                {
                    this._graphicspath.Dispose();
                    this._graphicspath = null;
                }
            }
            finally
            {
                this.mutexPointInElem.ReleaseMutex();
            }
            // The bounding box is recomputed after every change, including attributes this class
            // does not handle.
            this.SetBoundingBox();
			return true; 	 
		} 	


		internal override void OnDraw(Graphics g)
		{
			if((this.Display != objectVisibilityType.VISIBILITY_HIDDEN)
				&&(this.Visibility != objectVisibilityType.VISIBILITY_HIDDEN))
			{
				GraphicsState gfxstate = ApplyTransforms(this, g);
				if(this.HasChildNodes)
				{
					Draw(this, g);
				}
				
				Pen pen = this.GetPen(this);
				Brush brush = this.GetBrush(this);
				// The clip is saved so the gradient branch can restore it after excluding the
				// gradient path.
				Region oldclip = g.Clip;
				if(this.rx.animVal.value == 0 && this.ry.animVal.value == 0)
				{
                    
					if(brush != null)
					{
                        if (brush is System.Drawing.Drawing2D.PathGradientBrush)
                        {
                            // A PathGradientBrush paints only inside its own path. So the rest of
                            // the rectangle, with the clip excluding _gradientPath, is first
                            // filled with the gradient's first interpolation colour, and the
                            // gradient is drawn afterwards.
                            Region clippingRegion = new Region(this._gradientPath);
                            g.SetClip(clippingRegion, System.Drawing.Drawing2D.CombineMode.Exclude);
                            SolidBrush tmpsbrush = new SolidBrush(
                                ((System.Drawing.Drawing2D.PathGradientBrush)brush).InterpolationColors.Colors[0]
                            );
                            g.FillRectangle(tmpsbrush,
                                _x.animVal.value, _y.animVal.value,
                                _width.animVal.value, _height.animVal.value
                            );
                            tmpsbrush.Dispose();
                        }
                        // Restored before the main fill for both brush kinds; for other brushes it
                        // was never changed.
                        g.Clip = oldclip;
                        g.FillRectangle(brush, _x.animVal.value, _y.animVal.value, _width.animVal.value, _height.animVal.value);

					}

					if(pen != null)
					{
						g.DrawRectangle(pen, _x.animVal.value, _y.animVal.value, _width.animVal.value, _height.animVal.value);
					}
				}
				else
				{
					//this is a roundRect, drawn as a path of lines and arcs
					GraphicsPath path = new GraphicsPath();
					float Rx = this.rx.animVal.value;
					float Ry = this.ry.animVal.value;

					float x = this.x.animVal.value;
					float y = this.y.animVal.value;
					float Width = this.width.animVal.value;
					float Height = this.height.animVal.value;
					
					// A single given radius applies to both axes: rx = 8 with ry = 0 gives 8 and
					// 8.
					if (Rx == 0)
						Rx = Ry;
					if (Ry == 0)
						Ry = Rx;
					
					path.FillMode = FillMode.Winding;
					
					
					//if the x/y arc radii are too big, clip them because otheriwse it wont compute
					if (Rx * 2 > Width)
						Rx = Width / 2;

					// Same clamp vertically: height 40 with ry 30 gives ry 20.
					if (Ry * 2 > Height)
						Ry = Height / 2;

					//top line
					path.AddLine( x + Rx,			y,				x + Width - Rx,					y);

					//top right corner
					path.AddArc(	path.GetLastPoint().X - Rx,	path.GetLastPoint().Y,		Rx*2,		Ry*2,			270,	90);


					//right side
					path.AddLine( path.GetLastPoint().X,	path.GetLastPoint().Y,				x + Width,			y + Height - Ry);

					//bottom right corner
					path.AddArc(	path.GetLastPoint().X - Rx*2,	path.GetLastPoint().Y - Ry,		Rx*2,		Ry*2,			0,		90);

					
					//bottom line
					path.AddLine( path.GetLastPoint().X,	path.GetLastPoint().Y,				x + Rx,			y + Height);

					//left arc
					path.AddArc(	path.GetLastPoint().X - Rx,	path.GetLastPoint().Y - Ry*2,		Rx*2,		Ry*2,			90,		90);

					//left line
					path.AddLine( path.GetLastPoint().X,	path.GetLastPoint().Y,				x,			y + Ry);


					//top left corner
					path.AddArc(	path.GetLastPoint().X,	path.GetLastPoint().Y - Ry,		Rx*2,		Ry*2,			180,	90);


					// Tracing x = 0, y = 0, width 100, height 60, radius 10: the top line runs
					// (10,0)-(90,0) and the arc ends at (100,10). The right side reaches (100,50),
					// the next arc ends at (90,60) and the bottom line reaches (10,60). The path
					// then reaches (0,50) and (0,10), and the last arc closes at (10,0). Each
					// arc's box is placed from the previous end point.
					Region shape = new Region(path);
	
					// This branch fills the Region directly and does not apply the path-gradient
					// step used for plain rectangles.
					if (brush != null)
					{
						g.FillRegion(brush, shape);
					}

					if (pen!=null)
					{
						g.DrawPath(pen, path);
					}
				}

				if(gfxstate != null)
				{
					g.Restore(gfxstate);
				}
			}
		}

		/// <summary>
		/// The point is mapped by TransformPoint and tested against the unrounded rectangle, so the
		/// areas outside the rounded corners still hit. Inside the rectangle, a special brush or a
		/// fill that is neither Empty nor Transparent is a hit. Otherwise only points within half
		/// the stroke width of an edge count, and points just outside the rectangle never reach
		/// that test.
		/// </summary>
		public override bool PointInElement(PointF pt)
		{
            pt = TransformPoint(pt);
            RectangleF tmpRect = new RectangleF(x.animVal.value, y.animVal.value,
                width.animVal.value, height.animVal.value);

            if (tmpRect.Contains(pt.X, pt.Y))
            {
                
                if (this.UseSpecialBrush)
                {
                    return true;
                }

                if ((this.Fill != System.Drawing.Color.Empty && this.Fill != System.Drawing.Color.Transparent))
                {
                    return true;
                }
                System.Drawing.Drawing2D.GraphicsPath path = new System.Drawing.Drawing2D.GraphicsPath();
                path.AddRectangle(tmpRect);
                // The pen width equals StrokeWidth, so IsOutlineVisible accepts points up to half
                // of it from each edge.
                System.Drawing.Pen pen = new System.Drawing.Pen(System.Drawing.Brushes.Black, this.StrokeWidth);

                if (path.IsOutlineVisible(pt, pen))
                {
                    pen.Dispose();
                    return true;
                }
                pen.Dispose();
            }
            return false;
        }

		#region ISvgTransformable
		#endregion
		

		internal override void Reset()
		{
			base.Reset();
			// Each length is restored only if it exists; x is restored only when width also
			// exists.
			if (this._height != null)
			{
				_height.animVal.value = _height.baseVal.value;
			}
			if (this._width != null)
			{
				this._width.animVal.value = this._width.baseVal.value;
			}

			if (this._width != null && this._x != null)
			{
				this._x.animVal.value = this._x.baseVal.value;
			}
			if (this._y != null)
			{
				this._y.animVal.value = this._y.baseVal.value;
			}
			if (this._rx != null)
			{
				this._rx.animVal.value = this._rx.baseVal.value;
			}
			if (this._ry != null)
			{
				this._ry.animVal.value = this._ry.baseVal.value;
			}

            // The cached path is dropped and the box recomputed so both follow the restored
            // values.
            if (this._graphicspath != null)
            {
                this._graphicspath.Dispose();
                this._graphicspath = null;
            }
            this.SetBoundingBox();

			foreach(XmlNode node in this.ChildNodes)
			{
				CSVGElement elem = node as CSVGElement;
				if(elem != null)
				{
					elem.Reset();
				}
			}
		}

        /// <summary>
        /// Widens the animated rectangle by half the stroke width on every side: x = 10, width = 50
        /// and stroke 4 give X = 8, Width = 54. An exception keeps the assignments made before it
        /// and is not reported.
        /// </summary>
        private void SetBoundingBox()
        {
            try
            {
                this._bbox.X = this._x.animVal.value - this.StrokeWidth/2;
                this._bbox.Y = this._y.animVal.value - this.StrokeWidth/2;
                this._bbox.Width = (this._width.animVal.value) + this.StrokeWidth;
                this._bbox.Height = (this._height.animVal.value)+ this.StrokeWidth;
            }
            catch (Exception)
            {

            }
        }
		#region ISvgRectElement Members
		public ISvgAnimatedLength	height
		{ 
			
			get{return _height;} 
		}
		public ISvgAnimatedLength	rx
		{ 
			
			get{return _rx;} 
		}
		public ISvgAnimatedLength	ry
		{ 
			
			get{return _ry;} 
		}
		public ISvgAnimatedLength	width
		{ 
			
			get{return _width;} 
		}
		public ISvgAnimatedLength	x
		{ 
			
			get{return _x;} 
		}
		public ISvgAnimatedLength	y
		{ 
			
			get{return _y;} 
		}
		#endregion


		bool	DOM.IXmlElement.IsEmpty{ get{return this.IsEmpty;} set{this.IsEmpty = value;}}
	}
}
