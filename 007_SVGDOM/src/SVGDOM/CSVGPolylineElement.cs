/*
 * Represents an SVG polyline element as two point lists. The base list is parsed from the "points"
 * attribute at load time. The animated list is replaced on node changes and restored from the base
 * list on Reset. Drawing and the cached GraphicsPath read the animated list, and every parse into
 * either list recomputes the bounding box. The cached path is built lazily under a mutex and
 * disposed whenever the animated points change or the element is reset.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Xml;
using SVGDOM.Extended;
using SVGDOM.Internal;
using DOM;
using System.Threading;
using System.Collections.Specialized;
using System.Globalization;
namespace SVGDOM
{
	/// <summary>
	/// Summary description for CSVGPolylineElement.
	/// </summary>
	internal class CSVGPolylineElement : CSVGVisibleShape, ISvgPolylineElement, MouseEvents, ICachedPath
	{
		/// <summary>
		/// Points used for drawing and the cached path; replaced by LoadValueOnNodeChange and
		/// restored from _points by Reset.
		/// </summary>
		private CSVGPointList _animatedPoints;
		/// <summary>
		/// Base points parsed at load; Reset restores the animated list from these.
		/// </summary>
		public CSVGPointList _points;

        internal Mutex mutexPointInElem;

        private GraphicsPath _graphicspath = null;

		public CSVGPolylineElement(string prefix, string localName, string namespaceURI, XmlDocument doc) : base(prefix, localName, namespaceURI, doc)
		{

            mutexPointInElem = new Mutex();

			_animatedPoints = new CSVGPointList();
			_points = new CSVGPointList();
		}

        /// <summary>
        /// Builds the path once under the mutex and returns that instance until a node change or
        /// Reset disposes it. With fewer than two animated points the path stays empty. Otherwise
        /// the points are added twice, as a closed polygon and as open lines.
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
                        if (this.animatedPoints.numberOfItems > 1)
                        {
                            this._graphicspath.AddPolygon(this._animatedPoints.points);
                            this._graphicspath.AddLines(this._animatedPoints.points);
                        }
                    }
                }
                finally
                {
                    this.mutexPointInElem.ReleaseMutex();
                }
                return this._graphicspath;
            }
        }
 
		/// <summary>
		/// Reads the tokens as x,y pairs into a new array of Count/2 points and stores it in the
		/// given list. With five tokens the array holds two points and the fifth token is ignored.
		/// Also sets _bbox to the bounds of the points, without the stroke width.
		/// </summary>
		private void LoadPointValues(String stringValues, CSVGPointList pointlist)
		{
			StringCollection sc = CSVGParse.StringListFromString(stringValues);
			GraphicsPath gp = new GraphicsPath();

            RectangleF bufbbox;

			pointlist.clear();
			PointF[] pts = new PointF[sc.Count / 2];
			int pointCount = 0;
			// The loop moves two tokens per pass (here and at i++ below), so pass k reads tokens
			// 2k and 2k+1.
			for (int i = 0; i < sc.Count-1; i++)
			{
				// Convert.ToSingle uses the invariant culture and throws on a non-number; the
				// caller's catch turns that into SVGResult.Exception.
				pts[pointCount].X = Convert.ToSingle(sc[i], CultureInfo.InvariantCulture);
				pts[pointCount].Y = Convert.ToSingle(sc[i + 1], CultureInfo.InvariantCulture);
				i++;

				// A one-unit diagonal segment from each point lets GetBounds cover every point;
				// points (0,0) and (10,5) give bounds reaching (11,6).
				gp.AddLine(pts[pointCount].X ,
					pts[pointCount].Y,
					pts[pointCount].X + 1  ,
					pts[pointCount].Y + 1  );

				pointCount++;
			}
			pointlist.points = pts;
			bufbbox = gp.GetBounds();

            _bbox = bufbbox;
		}

		internal override SVGResult LoadSVGElementFromXMLNode(string attrName, String attrValue)
		{
			try
			{
				switch (attrName)
				{
					case "points" :
						_points.clear();
						this.LoadPointValues(attrValue, _points);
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
			base.LoadValueOnNodeChange(attributeName, attributeValue); 	 
			switch (attributeName) 	 
			{ 	 
				case "points" :    
					this.LoadPointValues(attributeValue, _animatedPoints);  	 
					// The cached path was built from the previous animated points, so it is
					// disposed and rebuilt on next access.
					if (this._graphicspath != null)
					{
						this._graphicspath.Dispose();
						this._graphicspath = null;
					}
					break;    
			}   
			return true; 	 
		}   


		internal override void OnDraw(Graphics g)
		{
			if((this.Display != objectVisibilityType.VISIBILITY_HIDDEN)
				&&(this.Visibility != objectVisibilityType.VISIBILITY_HIDDEN))
			{
				GraphicsState gfxstate = ApplyTransforms(this, g);

				// Children are drawn first, so the polyline's own fill and stroke paint over them.
				if(this.HasChildNodes)
				{
					Draw(this, g);
				}
				Pen pen = this.GetPen(this);
				Brush brush = this.GetBrush(this);
				
				if((brush != null) && (this.animatedPoints.numberOfItems > 1))
				{
					g.FillPolygon(brush, _animatedPoints.points);
				}
				
				if((pen != null) && (this.animatedPoints.numberOfItems >1))
				{
					g.DrawLines(pen, this._animatedPoints.points);
				}

				if(gfxstate != null)
				{
					g.Restore(gfxstate);
				}
				
			}

		}
        
		internal override void Reset()
		{
			base.Reset ();
			
			// Back to the points parsed at load; the bounding box is not recomputed here.
			_animatedPoints.points = _points.points;
            if (this._graphicspath != null)
            {
                this._graphicspath.Dispose();
                this._graphicspath = null;
            }
			foreach(XmlNode node in this.ChildNodes)
			{
				CSVGElement elem = node as CSVGElement;
				if(elem != null)
				{
					elem.Reset();
				}
			}

		}


		#region ISvgTransformable
		#endregion

		#region ISvgPolylineElement Members

		public ISvgPointList animatedPoints
		{
			get
			{
				return _animatedPoints;
			}
		}

		public ISvgPointList points
		{
			get
			{
				return _points;
			}
		}
		#endregion

	
		bool	DOM.IXmlElement.IsEmpty{ get{return this.IsEmpty;} set{this.IsEmpty = value;}}
	}
}
