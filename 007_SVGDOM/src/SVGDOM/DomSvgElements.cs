/*
 * Two SVG element types read their attributes from XML: a symbol element with x, y, width, height
 * and a viewBox, and a text-positioning element with x, y, dx and dy length lists, a baseline
 * shift and an href. Both follow one lifecycle. LoadSVGElementFromXMLNode fills base values during
 * load, passes unknown attributes to the base class, and turns any exception into
 * SVGResult.Exception with LastException set. LoadValueOnNodeChange writes animated values, and
 * Reset copies base values back into animated ones before recursing into child elements. The text
 * class keeps a pen position and a character counter in static fields that every instance shares.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Globalization;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Xml;
using SVGDOM.Extended;
using SVGDOM.Internal;
using DOM;

namespace SVGDOM
{
	/// <summary>
	/// Symbol element: attributes load into base values, runtime changes go to animated values, and
	/// drawing maps the viewBox onto the current clip box before drawing the content.
	/// </summary>
	internal class CSVGSymbolElement : CSVGTransformableObject, 
		ISvgSymbolElement
	{
		private ISvgAnimatedLength _height;
		/// <summary>
		/// Created in the constructor, unlike the four lengths, so Reset and OnDraw read it without
		/// a null check.
		/// </summary>
		private ISvgAnimatedRect _viewBox;
		private ISvgAnimatedLength _width;
		private ISvgAnimatedLength _x;
		private ISvgAnimatedLength _y;

		public CSVGSymbolElement
			(string prefix, string localName, string namespaceURI, XmlDocument doc):
			base(prefix, localName, namespaceURI, doc)
		{
			_viewBox = new CSVGAnimatedRect();
		}

		/// <summary>
		/// Explicit interface implementation that forwards both directions to the inherited
		/// IsEmpty.
		/// </summary>
		bool DOM.IXmlElement.IsEmpty
		{
			set
			{
				base.IsEmpty = value;
			}
			get
			{
				return base.IsEmpty;
			}
		}

		/// <summary>
		/// The base class gets the first chance; only when it declines are the four lengths
		/// checked. Each reports its animated value through ToString, so the current culture
		/// formats the number. Any other name, viewBox included, returns false.
		/// </summary>
		internal override bool GetRuntimeProperty(string propertyName,
			ref string propertyValue)
		{
			if (!base.GetRuntimeProperty(propertyName, ref propertyValue))
			{
				if (propertyName != null)
				{
					if (propertyName == "x" && this._x != null)
					{
						// The x, y, width and height fields stay null until their attribute is
						// loaded, so one that was never set is not reported.
						propertyValue = this._x.animVal.value.ToString();
						return true;
					}
					else if (propertyName == "y" && this._y != null)
					{
						propertyValue = this._y.animVal.value.ToString();
						return true;
					}
					else if (propertyName == "width" && this._width != null)
					{
						propertyValue = this._width.animVal.value.ToString();
						return true;
					}
					else if (propertyName == "height" && this._height != null)
					{
						propertyValue = this._height.animVal.value.ToString();
						return true;
					}
				}
				return false;
			}
			return true;
		}

		/// <summary>
		/// Each recognised length attribute builds a new animated length and replaces any earlier
		/// one. x and width use the horizontal orientation, y and height the vertical one. A
		/// recognised attribute returns OK at once, but a parse failure thrown inside the try block
		/// is caught and reported.
		/// </summary>
		internal override SVGResult LoadSVGElementFromXMLNode(string attrName,
			string attrValue)
		{
			StringCollection strs;
			SVGResult result;
			try
			{
				if (attrName != null)
				{
					if (attrName == "x")
					{
						this._x = new CSVGAnimatedLength(this._ownerSVGElement,
							SVGOrientation.SVG_ORIENTATION_X);
						this._x.baseVal.valueAsString = attrValue;
						return SVGResult.OK;
					}
					else if (attrName == "y")
					{
						this._y = new CSVGAnimatedLength(this._ownerSVGElement,
							SVGOrientation.SVG_ORIENTATION_Y);
						this._y.baseVal.valueAsString = attrValue;
						return SVGResult.OK;
					}
					else if (attrName == "width")
					{
						this._width = new CSVGAnimatedLength(this._ownerSVGElement,
							SVGOrientation.SVG_ORIENTATION_X);
						this._width.baseVal.valueAsString = attrValue;
						return SVGResult.OK;
					}
					else if (attrName == "height")
					{
						this._height = new CSVGAnimatedLength(this._ownerSVGElement,
							SVGOrientation.SVG_ORIENTATION_Y);
						this._height.baseVal.valueAsString = attrValue;
						return SVGResult.OK;
					}
					else if (attrName == "patternTransform")
					{
						// The value goes into the inherited transform list, while the
						// patternTransform property below still returns null.
						this.LoadValuesFromTransform(attrValue,
							this._transform.baseVal as CSVGTransformList);
						return SVGResult.OK;
					}
					else if (attrName == "viewBox")
					{
						// Exactly four tokens are needed, and any other count is ignored yet still
						// returns OK. For example, "0 0 100 50" gives x=0, y=0, width=100,
						// height=50. A token that is not a number makes Convert throw, and the
						// fields set before it stay changed.
						strs = CSVGParse.StringListFromString(attrValue);
						if (strs.Count == 4)
						{
							this._viewBox.baseVal.x = Convert.ToSingle(strs[0], CultureInfo.InvariantCulture);
							this._viewBox.baseVal.y = Convert.ToSingle(strs[1], CultureInfo.InvariantCulture);
							this._viewBox.baseVal.width = Convert.ToSingle(strs[2], CultureInfo.InvariantCulture);
							this._viewBox.baseVal.height = Convert.ToSingle(strs[3], CultureInfo.InvariantCulture);
						}
						return SVGResult.OK;
					}
				}
				// A null name, or any name not handled above, reaches the base class.
				result = base.LoadSVGElementFromXMLNode
					(attrName, attrValue);
			}
			catch (Exception exception)
			{
				 this.LastException = exception;
				 result = SVGResult.Exception;
			}
			return result;
		}

		/// <summary>
		/// The base result is ignored, and the method always returns true. A length that was never
		/// loaded is created here so that an animated change has somewhere to go. Only animVal is
		/// written, so Reset can later restore the loaded baseVal.
		/// </summary>
		internal override bool LoadValueOnNodeChange(string attributeName,
			string attributeValue)
		{
			base.LoadValueOnNodeChange(attributeName, attributeValue);
			if (attributeName != null)
			{
				if (attributeName == "x")
				{
					// Animated values are parsed as lengths, as on load, so unit suffixes such as
					// "px" are taken.
					if (this._x == null)
						this._x = new CSVGAnimatedLength(this._ownerSVGElement, SVGOrientation.SVG_ORIENTATION_X);
					this._x.animVal.valueAsString = attributeValue;
				}
				else if (attributeName == "y")
				{
					if (this._y == null)
						this._y = new CSVGAnimatedLength(this._ownerSVGElement, SVGOrientation.SVG_ORIENTATION_Y);
					this._y.animVal.valueAsString = attributeValue;
				}
				else if (attributeName == "width")
				{
					if (this._width == null)
						this._width = new CSVGAnimatedLength(this._ownerSVGElement, SVGOrientation.SVG_ORIENTATION_X);
					this._width.animVal.valueAsString = attributeValue;
				}
				else if (attributeName == "height")
				{
					if (this._height == null)
						this._height = new CSVGAnimatedLength(this._ownerSVGElement, SVGOrientation.SVG_ORIENTATION_Y);
					this._height.animVal.valueAsString = attributeValue;
				}
			}
			return true;
		}

		/// <summary>
		/// Nothing is drawn when Display or Visibility is hidden. The graphics state is saved first
		/// and restored after drawing, so the viewBox scale and translation do not leak into
		/// elements drawn later on the same Graphics.
		/// </summary>
		internal override void OnDraw(Graphics g)
		{
			GraphicsState gState;
			RectangleF viewBox;
			float widthScale;
			float heightScale;
			if (base.Display != objectVisibilityType.VISIBILITY_HIDDEN && 
				base.Visibility != objectVisibilityType.VISIBILITY_HIDDEN)
			{
				gState = g.Save();
				viewBox = new RectangleF();
				viewBox.X = 0f;
				viewBox.Y = 0f;
				viewBox.X = this.viewBox.animVal.x;
				viewBox.Y = this.viewBox.animVal.y;
				viewBox.Width = this.viewBox.animVal.width;
				viewBox.Height = this.viewBox.animVal.height;
				// Both viewBox sides must be positive, which also keeps the divisions below from
				// dividing by zero.
				if (viewBox.Width > 0 && viewBox.Height > 0)
				{
					// An empty clip box would produce a zero scale that collapses everything, so
					// scaling is skipped.
					if (g.ClipBounds.Height != 0 && g.ClipBounds.Width != 0)
					{
						// The scale is uniform: the clip box's longer side sets it, so content
						// fits that side and may overflow the other. Example: clip 200x100 with
						// viewBox 50x50 uses widthScale = 200/50 = 4, scaling both axes by 4.
						heightScale = g.ClipBounds.Height / viewBox.Height;
						widthScale = g.ClipBounds.Width / viewBox.Width;
						if (g.ClipBounds.Height > g.ClipBounds.Width)
						{
							g.ScaleTransform(heightScale, heightScale);
						}
						else
						{
							g.ScaleTransform(widthScale, widthScale);
						}
					}
				}
				// The translation is added after the scale in the default prepend order, so it
				// applies in viewBox units. A viewBox starting at (10,20) moves that point to the
				// origin.
				if (viewBox.X != 0f || viewBox.Y != 0f)
				{
					g.TranslateTransform(viewBox.X * -1, viewBox.Y * -1);
				}
				this.Draw(this, g);
				g.Restore(gState);
			}
		}

		/// <summary>
		/// The animated lengths and the viewBox are restored from their base values. Lengths are
		/// copied as strings, so they are parsed again. Lengths that were never created are skipped
		/// through the getters, which return the same fields.
		/// </summary>
		internal override void Reset()
		{
			CSVGElement e;
			base.Reset();
			if (this.height != null)
			{
				this._height.animVal.valueAsString = this._height.baseVal.valueAsString;
			}
			if (this.width != null)
			{
				this._width.animVal.valueAsString = this._width.baseVal.valueAsString;
			}
			if (this.x != null)
			{
				this._x.animVal.valueAsString = this._x.baseVal.valueAsString;
			}
			if (this.y != null)
			{
				this._y.animVal.valueAsString = this._y.baseVal.valueAsString;
			}
			this._viewBox.animVal.x = this._viewBox.baseVal.x;
			this._viewBox.animVal.y = this._viewBox.baseVal.y;
			this._viewBox.animVal.width = this._viewBox.baseVal.width;
			this._viewBox.animVal.height = this._viewBox.baseVal.height;
			// Child nodes that are not CSVGElement, such as text or comments, are skipped. Each
			// element child resets its own subtree.
			foreach (XmlNode _xmlNode in base.ChildNodes)
			{
				e = _xmlNode as CSVGElement;
				if (e == null)
				{
					continue;
				}
				e.Reset();
			}
		}

		public ISvgAnimatedLength height
		{
			get
			{
				return this._height;
			}
		}

		public ISvgAnimatedEnumeration patternContentUnits
		{
			get
			{
				return null;
			}
		}

		public ISvgAnimatedTransformList patternTransform
		{
			get
			{
				return null;
			}
		}

		public ISvgAnimatedEnumeration patternUnits
		{
			get
			{
				return null;
			}
		}

		public ISvgAnimatedPreserveAspectRatio preserveAspectRatio
		{
			get
			{
				return null;
			}
		}

		public ISvgAnimatedRect viewBox
		{
			get
			{
				return this._viewBox;
			}
		}

		public ISvgAnimatedLength width
		{
			get
			{
				return this._width;
			}
		}

		public ISvgAnimatedLength x
		{
			get
			{
				return this._x;
			}
		}

		public ISvgAnimatedLength y
		{
			get
			{
				return this._y;
			}
		}
	}

	internal partial class CSVGTextPositioningElement : CSVGVisibleShape, 
		ISvgTextPositioningElement, ISvgTextContentElement, SVGDOM.Extended.MouseEvents,
            SVGDOM.Internal.ICachedPath, SVGDOM.Internal.TextHelper
	{
		/// <summary>
		/// Stays null until a baseline-shift attribute is loaded, which is why AdjustPoint and
		/// Reset test it.
		/// </summary>
		protected CSVGAnimatedString _baselineShift;
		/// <summary>
		/// Starts true, and Reset clears it when the text has tspan or tref children, more than one
		/// position entry, or a vertical glyph orientation.
		/// </summary>
		private bool _bIsSimpleElement;
		protected ulong _characterStartPosition;
		/// <summary>
		/// Static, so one counter serves every text element. An x or y change on any instance sets
		/// it back to zero.
		/// </summary>
		internal static ulong _currentCharacterPosition;
		private Font _currentFont;
		/// <summary>
		/// Static pen position shared by all instances. Each constructor call moves it back to the
		/// origin, and x or y changes move it to the first position entries.
		/// </summary>
		internal static PointF _currentPoint;
		protected CSVGAnimatedLengthList _dx;
		protected CSVGAnimatedLengthList _dy;
		protected Graphics _g;
		/// <summary>
		/// Holds glyphInfo entries indexed by character number, which GetCharPath and the start and
		/// end position getters read.
		/// </summary>
		private ArrayList _glyphInfoList;
		protected GraphicsPath _graphicsPath;
		private ISvgAnimatedString _href;
		private ulong _internalCharacterPosition;
		protected CSVGAnimatedLengthList _x;
		protected CSVGAnimatedLengthList _y;

		/// <summary>
		/// The four position lists and href are created empty so that loading and Reset can use
		/// their baseVal and animVal directly. The baseline shift is left null until its attribute
		/// appears.
		/// </summary>
		public CSVGTextPositioningElement
			(string prefix, string localName, string namespaceURI, XmlDocument doc):
			base(prefix, localName, namespaceURI, doc)
		{
			this._y = new CSVGAnimatedLengthList();
			this._x = new CSVGAnimatedLengthList();
			this._dy = new CSVGAnimatedLengthList();
			this._dx = new CSVGAnimatedLengthList();
			this._href = new CSVGAnimatedString();
			this._characterStartPosition = 0L;
			CSVGTextPositioningElement._currentPoint = new PointF(0f, 0f);
			this._bIsSimpleElement = true;
		}

		/// <summary>
		/// Returns a shifted copy and needs _currentFont set first. The point is first raised by a
		/// quarter of the font size, since y grows downward. Then "sub" lowers it and "super"
		/// raises it by a quarter of FontSize. A plain number raises it by that amount, so "5"
		/// subtracts 5. A percentage uses a share of FontSize: with FontSize 20, "50%" gives a
		/// factor of -0.5, so Y changes by -10. Any other text makes Convert throw.
		/// </summary>
		internal PointF AdjustPoint(PointF pt)
		{
			PointF pointF = new PointF(pt.X, pt.Y);
			pointF.Y -= this._currentFont.Size * 0.25f;
			if (this._baselineShift != null)
			{
				if (this._baselineShift.m_animVal == "sub")
				{
					pointF.Y += this.FontSize * 0.25f;
				}
				else if (this._baselineShift.m_animVal == "super")
				{
					pointF.Y -= this.FontSize * 0.25f;
				}
				else if (this._baselineShift.m_animVal != "baseline")
				{
					if (this._baselineShift.m_animVal.IndexOf('%') == -1)
					{
						pointF.Y = pointF.Y + Convert.ToSingle(this._baselineShift.m_animVal, CultureInfo.InvariantCulture) * -1f;
					}
					else
					{
						float shiftFactor = Convert.ToSingle
                            (this._baselineShift.m_animVal.Replace("%", ""), CultureInfo.InvariantCulture) / 100f * 
                            -1f;
						pointF.Y += this.FontSize * shiftFactor;
					}
				}
				else
				{
					pointF.Y += 0f;
				}
			}
			return pointF;
		}

		/// <summary>
		/// The target is cleared and refilled with new lengths, one for each source item. Only the
		/// numeric value is copied, so the target holds separate objects rather than shared ones.
		/// </summary>
		private void CopyLengthList(ISvgLengthList lengthListFrom, ISvgLengthList
			lengthListTo)
		{
			lengthListTo.clear();
			for (ulong i = 0; i < lengthListFrom.numberOfItems; i = i + 1)
			{
				ISvgLength length = base.OwnerSVGElement.createSVGLength();
				((CSVGLength)length).value = lengthListFrom.getItem(i).value;
				lengthListTo.appendItem(length);
			}
		}

		/// <summary>
		/// Explicit interface implementation that forwards both directions to the class's own
		/// IsEmpty.
		/// </summary>
		bool DOM.IXmlElement.IsEmpty
		{
			set
			{
				this.IsEmpty = value;
			}
			get
			{
				return this.IsEmpty;
			}
		}

		public char getChar(ulong charnum)
		{
			return ' ';
		}

		public long getCharNumAtPosition(ISvgPoint point)
		{
			return 0;
		}

		/// <summary>
		/// charnum is cast to int before the range check. An index at or past the list count
		/// returns null.
		/// </summary>
		public GraphicsPath GetCharPath(ulong charnum)
		{
			if ((int)charnum >= this._glyphInfoList.Count)
			{
				return null;
			}
			return ((CSVGTextPositioningElement.glyphInfo)this._glyphInfoList[(int)charnum]).path;
		}

		public float getComputedTextLength()
		{
			return 0f;
		}

		/// <summary>
		/// Gives the bottom-right corner of the glyph bounds. Bounds (10,5,8,12) give (18,17), and
		/// an index outside the glyph list gives null.
		/// </summary>
		public ISvgPoint getEndPositionOfChar(ulong charnum)
		{
			CSVGPoint cSVGPoint;
			if ((int)charnum >= this._glyphInfoList.Count)
			{
				return null;
			}
			cSVGPoint = new CSVGPoint();
			RectangleF rectangleF = ((CSVGTextPositioningElement.glyphInfo)this._glyphInfoList[(int)charnum]).bounds;
			cSVGPoint.x = rectangleF.X + rectangleF.Width;
			cSVGPoint.y = rectangleF.Y + rectangleF.Height;
			return cSVGPoint;
		}

		public ISvgRect getExtentOfChar(ulong charnum)
		{
			return null;
		}

		public long getNumberOfChars()
		{
			return 0;
		}

		public float getRotationOfChar(ulong charnum)
		{
			return 0f;
		}

		/// <summary>
		/// Gives the top-left corner of the glyph bounds, with the same out-of-range null as the
		/// end-position method.
		/// </summary>
		public ISvgPoint getStartPositionOfChar(ulong charnum)
		{
			CSVGPoint cSVGPoint;
			if ((int)charnum >= this._glyphInfoList.Count)
			{
				return null;
			}
			cSVGPoint = new CSVGPoint();
			RectangleF rectangleF = ((CSVGTextPositioningElement.glyphInfo)this._glyphInfoList[(int)charnum]).bounds;
			cSVGPoint.x = rectangleF.X;
			cSVGPoint.y = rectangleF.Y;
			return cSVGPoint;
		}

		public float getSubStringLength(ulong charnum, ulong nchars)
		{
			return 0f;
		}

		/// <summary>
		/// Only sets the simple-element flag back to true. Reset works the flag out again.
		/// </summary>
		public void Initialize()
		{
			this._bIsSimpleElement = true;
		}

		/// <summary>
		/// The target list is cleared first, so a new attribute value replaces the old positions
		/// instead of adding to them. Each token becomes its own length: "10 20 30" gives three
		/// entries. The orientation is assigned before the value string is parsed.
		/// </summary>
		private void LoadPositions(string data, ISvgLengthList lengthList,
			SVGOrientation orientation)
		{
			StringCollection strs;
			ISvgLength length;
			lengthList.clear();
			strs = CSVGParse.StringListFromString(data);
			foreach (string str in strs)
			{
				length = base.OwnerSVGElement.createSVGLength();
				((CSVGLength)length).orientation = orientation;
				((CSVGLength)length).valueAsString = str;
				lengthList.appendItem(length);
			}
		}

		/// <summary>
		/// x, y, dx and dy fill the base lists. baseline-shift builds a new animated string each
		/// time it is loaded. href is taken with or without the xlink prefix.
		/// </summary>
		internal override SVGResult LoadSVGElementFromXMLNode(string attrName,
			string attrValue)
		{
			SVGResult result;
			try
			{
				if (attrName != null)
				{
					if (attrName == "x")
					{
						this.LoadPositions(attrValue, this._x.baseVal,
							SVGOrientation.SVG_ORIENTATION_X);
						return SVGResult.OK;
					}
					else if (attrName == "y")
					{
						this.LoadPositions(attrValue, this._y.baseVal,
							SVGOrientation.SVG_ORIENTATION_Y);
						return SVGResult.OK;
					}
					else if (attrName == "dx")
					{
						this.LoadPositions(attrValue, this._dx.baseVal,
							SVGOrientation.SVG_ORIENTATION_X);
						return SVGResult.OK;
					}
					else if (attrName == "dy")
					{
						this.LoadPositions(attrValue, this._dy.baseVal,
							SVGOrientation.SVG_ORIENTATION_Y);
						return SVGResult.OK;
					}
					else if (attrName == "baseline-shift")
					{
						this._baselineShift = new CSVGAnimatedString();
						this._baselineShift.baseVal = attrValue;
						return SVGResult.OK;
					}
                    else if (attrName == "href" || attrName == "xlink:href")
                    {
                        this._href.baseVal = attrValue;
                        return SVGResult.OK;
                    }
                }
				// A null name, or any name not handled above, reaches the base class.
				result = base.LoadSVGElementFromXMLNode
					(attrName, attrValue);
			}
			catch (Exception exception)
			{
				this.LastException = exception;
				result = SVGResult.Exception;
			}
			return result;
		}

		/// <summary>
		/// An x or y change throws away the cached path for a new empty winding-fill path and
		/// resets both character counters. It then moves the shared pen to the first animated x and
		/// y entries, so a change to either axis also reads the other axis again. Other attributes
		/// reach only the base class, and the method always returns true.
		/// </summary>
		internal override bool LoadValueOnNodeChange(string attributeName,
			string attributeValue)
		{
			base.LoadValueOnNodeChange(attributeName, attributeValue);
			if (attributeName != null)
			{
				if (attributeName == "x")
				{
					this._graphicsPath = new GraphicsPath();
					this._graphicsPath.FillMode = FillMode.Winding;
					this._internalCharacterPosition = 0;
					this.LoadPositions(attributeValue, this._x.animVal,
						SVGOrientation.SVG_ORIENTATION_X);
					CSVGTextPositioningElement._currentCharacterPosition = 0L;
					if (this.x.animVal.numberOfItems > 0)
					{
						CSVGTextPositioningElement._currentPoint.X = this.x.animVal.
							getItem(0).value;
					}
					if (this.y.animVal.numberOfItems > 0)
					{
						CSVGTextPositioningElement._currentPoint.Y = this.y.animVal.
							getItem(0).value;
					}
				}
				else if (attributeName == "y")
				{
					this._graphicsPath = new GraphicsPath();
					this._graphicsPath.FillMode = FillMode.Winding;
					this._internalCharacterPosition = 0;
					this.LoadPositions(attributeValue, this._y.animVal, 
						SVGOrientation.SVG_ORIENTATION_Y);
					CSVGTextPositioningElement._currentCharacterPosition = 0;
					if (this.x.animVal.numberOfItems > 0)
					{
						 CSVGTextPositioningElement._currentPoint.X = this.x.animVal.
                             getItem(0).value;
					}
					if (this.y.animVal.numberOfItems > 0)
					{
						CSVGTextPositioningElement._currentPoint.Y = this.y.animVal.
							getItem(0).value;
					}
				}
			}
			return true;
		}

		public override bool PointInElement(PointF pt)
		{
			// The point is mapped into this element's space before the bounding-box test.
			pt = this.TransformPoint(pt);
			if (this._bbox.Contains(pt.X, pt.Y))
			{
				return true;
			}
			// Only a text element goes on to test its tspan children, passing them the point it
			// has already transformed. The first child that reports a hit ends the search.
			if (this is CSVGTextElement)
			{
				foreach (XmlNode _xmlNode in base.ChildNodes)
				{
					CSVGTSpanElement _csvgtSpanElement = _xmlNode as 
						CSVGTSpanElement;
					if (_csvgtSpanElement == null || !_csvgtSpanElement.
                        PointInElement(pt))
					{
						continue;
					}
					return true;
				}
			}
			return false;
		}

		/// <summary>
		/// After the base values are restored, the simple flag is worked out from the animated
		/// lists, which at this point match the base lists. For example, x="10" stays simple, while
		/// x="10 20" does not.
		/// </summary>
		internal override void Reset()
		{
			CSVGElement e;
			base.Reset();
			this._href.animVal = this._href.baseVal;
			this.CopyLengthList(this._x.baseVal, this._x.animVal);
			this.CopyLengthList(this._y.baseVal, this._y.animVal);
			this.CopyLengthList(this._dx.baseVal, this._dx.animVal);
			this.CopyLengthList(this._dy.baseVal, this._dy.animVal);
			if (this._baselineShift != null)
			{
				this._baselineShift.animVal = this._baselineShift.baseVal;
			}
			this._bIsSimpleElement = true;
			foreach (XmlNode _xmlNode in base.ChildNodes)
			{
				e = _xmlNode as CSVGElement;
				if (e == null)
				{
					continue;
				}
				e.Reset();
				// Child elements other than tspan and tref are still reset but do not affect the
				// flag.
				if (e.Name != "tspan" && e.Name != "tref")
				{
					continue;
				}
				this._bIsSimpleElement = false;
			}
			if (this._x.animVal.numberOfItems > 1 || this._y.animVal.numberOfItems 
                 > 1 || this._dx.animVal.numberOfItems > 1 || 
                 this._dy.animVal.numberOfItems > 1 || base.GlyphOrientationVertical 
                 != null)
			{
				this._bIsSimpleElement = false;
			}
		}

		public void selectSubString(ulong charnum, ulong nchars)
		{
		}

		/// <summary>
		/// Stores the Graphics reference for later calls. The element does not dispose of it.
		/// </summary>
		public void SetGraphics(Graphics g)
		{
			this._g = g;
		}

		public virtual GraphicsPath AssembledPath
		{
			get
			{
				return this._graphicsPath;
			}
		}

		public ISvgAnimatedString baselineShift
		{
			get
			{
				return this._baselineShift;
			}
		}

		/// <summary>
		/// Exposes the same box that PointInElement tests.
		/// </summary>
		public RectangleF bounds
		{
			set
			{
				this._bbox = value;
			}
			get
			{
				return this._bbox;
			}
		}

		internal ulong CharacterStartPosition
		{
			set
			{
				this._characterStartPosition = value;
			}
			get
			{
				return this._characterStartPosition;
			}
		}

		public ISvgAnimatedLengthList dx
		{
			get
			{
				return this._dx;
			}
		}

		public ISvgAnimatedLengthList dy
		{
			get
			{
				return this._dy;
			}
		}

		public ISvgAnimatedString href
		{
			get
			{
				return this._href;
			}
		}

		public bool IsSimpleElement
		{
			get
			{
				return this._bIsSimpleElement;
			}
		}

		public ISvgAnimatedEnumeration lengthAdjust
		{
			get
			{
				return null;
			}
		}

		public ISvgAnimatedNumberList rotate
		{
			get
			{
				return null;
			}
		}

		public ISvgAnimatedLength textLength
		{
			get
			{
				return null;
			}
		}

		public ISvgAnimatedLengthList x
		{
			get
			{
				return this._x;
			}
		}

		public ISvgAnimatedLengthList y
		{
			get
			{
				return this._y;
			}
		}

		/// <summary>
		/// Per-character record holding a glyph's bounding rectangle and outline, read by index
		/// from the glyph list.
		/// </summary>
		private struct glyphInfo
		{
			public RectangleF bounds;

			public GraphicsPath path;
		}
	}
}
