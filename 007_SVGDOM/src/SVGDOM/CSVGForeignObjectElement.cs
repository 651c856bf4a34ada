using System;
using System.Drawing;
using System.Xml;

namespace SVGDOM
{
	/// <summary>
	/// SVGForeignObjectElement feature set.
	/// </summary>
	internal class CSVGForeignObjectElement : CSVGVisibleShape, ISvgForeignObjectElement
	{
		private ISvgAnimatedLength _height;
		private ISvgAnimatedLength _width;
		private ISvgAnimatedLength _x;
		private ISvgAnimatedLength _y;
		
		public CSVGForeignObjectElement(string prefix, string localName, string namespaceURI, XmlDocument doc):base(prefix,localName,namespaceURI,doc)
		{
			// Width and x measure against the X orientation and height and y against Y, so
			// percentage lengths resolve against the matching viewport axis.
			_x = new CSVGAnimatedLength(_ownerSVGElement,SVGOrientation.SVG_ORIENTATION_X);
			_y = new CSVGAnimatedLength(_ownerSVGElement,SVGOrientation.SVG_ORIENTATION_Y);
			_width = new CSVGAnimatedLength(_ownerSVGElement,SVGOrientation.SVG_ORIENTATION_X);
			_height = new CSVGAnimatedLength(_ownerSVGElement,SVGOrientation.SVG_ORIENTATION_Y);
		}
		internal override SVGResult LoadSVGElementFromXMLNode(string attrName, string attrValue)
		{
			try
			{
				switch(attrName)
				{
					case "x":
						_x.baseVal.valueAsString = attrValue;
						break;
					case "y":
						_y.baseVal.valueAsString = attrValue;
						break;
					case "width":
						_width.baseVal.valueAsString = attrValue;
						break;
					case "height":
						_height.baseVal.valueAsString = attrValue;
						break;
					default:
						return base.LoadSVGElementFromXMLNode(attrName,attrValue);
				}
				// The bounding box is refreshed after each attribute, so it holds a partial box
				// until all four are read; unknown attributes return early and skip this.
				SetBoundingBox();
				return SVGResult.OK;
			}
			catch(Exception ex)
			{
				LastException = ex;
				return SVGResult.Exception;
			}
		}

		internal override bool LoadValueOnNodeChange(string attributeName, string attributeValue)
		{
			base.LoadValueOnNodeChange(attributeName,attributeValue);

			switch(attributeName)
			{
				case "x":
					// The value is parsed as a length, so units such as "10px" are handled
					// the same way as on the base-value path.
					_x.animVal.valueAsString = attributeValue;
					break;
				case "y":
					_y.animVal.valueAsString = attributeValue;
					break;
				case "width":
					_width.animVal.valueAsString = attributeValue;
					break;
				case "height":
					_height.animVal.valueAsString = attributeValue;
					break;
			}
			// Unlike the ellipse, a change here does not refresh the bounding box, which keeps the
			// old values until Reset.
			return true;
		}

		internal override void OnDraw(Graphics g)
		{
			if (Display == objectVisibilityType.VISIBILITY_HIDDEN || Visibility == objectVisibilityType.VISIBILITY_HIDDEN)
				return;
			System.Drawing.Drawing2D.GraphicsState state=ApplyTransforms(this,g);
			Draw(this,g);
			if (state != null)
				g.Restore(state); // Restore original transform...
		}

		public override bool PointInElement(PointF pt)
		{
			PointF pt2 =TransformPoint(pt);
			// A negative width or height gives a rectangle that Contains never matches, so such an
			// object cannot be hit.
			RectangleF rcBounds = new RectangleF(_x.animVal.value,_y.animVal.value,_width.animVal.value,_height.animVal.value);
			return rcBounds.Contains(pt2.X,pt2.Y);
		}

		internal override void Reset()
		{
			base.Reset ();
			// Animated values return to the parsed base values before the bounding box is rebuilt
			// from them.
			_height.animVal.value = _height.baseVal.value;
			_width.animVal.value = _width.baseVal.value;
			_x.animVal.value = _x.baseVal.value;
			_y.animVal.value = _y.baseVal.value;
			SetBoundingBox();
			// Reset all childNodes...
			foreach(XmlNode node in this.ChildNodes)
			{
				CSVGElement elem = node as CSVGElement;
				if (elem != null)
					elem.Reset();
			}
		}

		// Helper functions...
		// Bounding Box: BBox contains the bounding box of the element. For container elements like g, 
		// it is the tightest fitting box that surrounds all children. (Text and image elements are containers.) 
		// Clipping paths and masks can optionally be referenced as well.
		private void SetBoundingBox()
		{
			try
			{
				_bbox.X = _x.animVal.value;
				_bbox.Y = _y.animVal.value;
				_bbox.Width = _width.animVal.value;
				_bbox.Height = _height.animVal.value;
			}
			catch{}
		}

		// ISvgForeignObjectElement
		public ISvgAnimatedLength height {get{return _height;}}
		public ISvgAnimatedLength width {get{return _width;}}
		public ISvgAnimatedLength x {get{return _x;}}
		public ISvgAnimatedLength y {get{return _y;}}
	}
}
