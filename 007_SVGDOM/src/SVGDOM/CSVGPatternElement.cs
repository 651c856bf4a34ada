/*
 * Pattern element built on the gradient element base. It parses x, y, width, height, viewBox,
 * patternTransform, translateX and translateY, and passes every other attribute to the base class.
 * Loading an attribute fills base values, and a later node change writes the animated lengths.
 * Reset copies the base values back into the animated ones and then resets each child element.
 * GetRuntimeProperty reports the animated lengths as strings. The four lengths stay null until
 * their attribute is loaded, while the viewBox rectangle exists from construction.
 */
using System;
using System.Xml;
using System.Collections.Specialized;
using System.Globalization;
using System.Drawing.Drawing2D;
using SVGDOM.Extended;

namespace SVGDOM
{
	internal class CSVGPatternElement : CSVGGradientElement, ISvgPatternElement, ISvgElement, DOM.IXmlElement
	{
		/// <summary>
		/// Each length is created anew whenever its attribute is loaded, which replaces the
		/// previous object and any animated value it held.
		/// </summary>
		private ISvgAnimatedLength _height;
		/// <summary>
		/// A viewBox attribute fills only baseVal, both at load and on a change; animVal gets those
		/// numbers only in Reset.
		/// </summary>
		private ISvgAnimatedRect _viewBox;
		private ISvgAnimatedLength _width;
		private ISvgAnimatedLength _x;
		private ISvgAnimatedLength _y;
		/// <summary>
		/// These are set only by the translateX and translateY attributes and start at 0; this
		/// class's Reset leaves them unchanged.
		/// </summary>
		internal float translateX = 0.0F;
		internal float translateY = 0.0F;
		public CSVGPatternElement(string prefix, string localName, string namespaceURI, XmlDocument doc)
			: base(prefix, localName, namespaceURI, doc)
		{
			_viewBox = new CSVGAnimatedRect();
		}

		bool DOM.IXmlElement.IsEmpty
		{
			get 
			{
				return IsEmpty;
			}
			set
			{
				IsEmpty = value;
			}
		}



		/// <summary>
		/// The base class is asked first, and only if it declines are the four lengths tried. Any
		/// other name returns false and leaves propertyValue as it was passed in. A loaded width of
		/// 50 gives "50", read from animVal through ToString() with no culture argument.
		/// </summary>
		internal override bool GetRuntimeProperty(string propertyName, ref string propertyValue) 
		{
			bool baseResult = base.GetRuntimeProperty(propertyName, ref propertyValue);
			if (!baseResult) 
			{
				switch (propertyName) 
				{
					case "x": 
						// An attribute that was never loaded reads as its default, 0, as when the
						// pattern is drawn.
						propertyValue = _x == null ? "0" : _x.animVal.value.ToString();  
						return true;
					case "y":
						propertyValue = _y == null ? "0" : _y.animVal.value.ToString();  
						return true;
					case "width":
						propertyValue = _width == null ? "0" : _width.animVal.value.ToString();  
						return true;
					case "height":
						propertyValue = _height == null ? "0" : _height.animVal.value.ToString();  
						return true;
				}
				return false;
			}
			return true;
		}// internal override bool GetRuntimeProperty(string propertyName, ref string propertyValue) 
		
		
		/// <summary>
		/// Recognised attributes return OK, and other names return whatever the base class returns.
		/// Any exception is kept in LastException and reported as SVGResult.Exception, including a
		/// FormatException from a viewBox such as "0 0 a 10". Values set before the failing step
		/// stay set.
		/// </summary>
		internal override SVGResult LoadSVGElementFromXMLNode(string attrName, string attrValue)
		{
			try 
			{
				StringCollection stl;
				switch(attrName) 
				{						
					case "x":
						// x and width use the X orientation, and y and height use the Y
						// orientation.
						_x = new CSVGAnimatedLength( _ownerSVGElement, SVGDOM.SVGOrientation.SVG_ORIENTATION_X);
						_x.baseVal.valueAsString = attrValue;
						break;
					case "y":
						_y = new CSVGAnimatedLength( _ownerSVGElement, SVGDOM.SVGOrientation.SVG_ORIENTATION_Y);
						_y.baseVal.valueAsString = attrValue;
						break;
					case "width":
						_width = new CSVGAnimatedLength( _ownerSVGElement, SVGDOM.SVGOrientation.SVG_ORIENTATION_X);
						_width.baseVal.valueAsString = attrValue;
						break;
					case "height":
						_height = new CSVGAnimatedLength( _ownerSVGElement, SVGDOM.SVGOrientation.SVG_ORIENTATION_Y);
						_height.baseVal.valueAsString = attrValue;
						break;
					case "patternTransform": 
						// The transform text is parsed into the inherited _transform base list.
						LoadValuesFromTransform(Convert.ToString(attrValue), (_transform.baseVal as CSVGTransformList));
						break;						
					case "viewBox":
						// Any count other than four, such as "0 0 10", leaves the previous
						// rectangle untouched and raises no error.
						stl = CSVGParse.StringListFromString(attrValue);
						if (stl.Count == 4)
						{
							// Convert.ToSingle uses the invariant culture, so a comma decimal locale
							// still reads "1.5" as one and a half.
							_viewBox.baseVal.x = Convert.ToSingle( stl[0], CultureInfo.InvariantCulture );
							_viewBox.baseVal.y = Convert.ToSingle( stl[1], CultureInfo.InvariantCulture );
							_viewBox.baseVal.width = Convert.ToSingle( stl[2], CultureInfo.InvariantCulture );
							_viewBox.baseVal.height = Convert.ToSingle( stl[3], CultureInfo.InvariantCulture );
						};
						break;
					case "translateX":
						translateX =Convert.ToSingle( attrValue, CultureInfo.InvariantCulture);
						break;
					case "translateY":
						translateY =Convert.ToSingle( attrValue, CultureInfo.InvariantCulture);
						break;
					default:
						return base.LoadSVGElementFromXMLNode(attrName, attrValue);
				}
			}
			catch (Exception e) 
			{
				LastException = e;
				return SVGResult.Exception;
			}
			return SVGResult.OK;
		} // internal override SVGResult LoadSVGElementFromXMLNode(string attrName, string attrValue)

		
		/// <summary>
		/// The base handler runs first, its result is ignored, and this method always returns true.
		/// Lengths are written to animVal, so Reset can restore their loaded values. There is no
		/// exception handler here, and a length whose attribute was never loaded is null, so
		/// changing that attribute throws NullReferenceException.
		/// </summary>
		internal override bool LoadValueOnNodeChange(string attributeName, string attributeValue)
		{
			base.LoadValueOnNodeChange(attributeName, attributeValue);
			StringCollection stl;
			switch(attributeName) 
			{						
				case "x":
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
				case "viewBox":
					stl = CSVGParse.StringListFromString(attributeValue);
					if (stl.Count == 4)
					{
						_viewBox.baseVal.x = Convert.ToSingle(stl[0], CultureInfo.InvariantCulture);
						_viewBox.baseVal.y = Convert.ToSingle(stl[1], CultureInfo.InvariantCulture);
						_viewBox.baseVal.width = Convert.ToSingle(stl[2], CultureInfo.InvariantCulture);
						_viewBox.baseVal.height = Convert.ToSingle(stl[3], CultureInfo.InvariantCulture);
					}
					break;
				case "translateX":
					translateX =Convert.ToSingle( attributeValue, CultureInfo.InvariantCulture);
					break;
				case "translateY":
					translateY =Convert.ToSingle( attributeValue, CultureInfo.InvariantCulture);
					break;
			}
			return true;
		}// internal override bool LoadValueOnNodeChange(string attributeName, string attributeValue)

		
		/// <summary>
		/// Runs the base reset, then copies each loaded length's base string and the viewBox's four
		/// base numbers into the animated values. After that, every child that is a CSVGElement is
		/// reset in document order; other nodes, such as text, are skipped.
		/// </summary>
		internal override void Reset()
		{
			base.Reset();
			if (height != null)  
				_height.animVal.valueAsString = _height.baseVal.valueAsString;
			if (width != null)  
			{
				_width.animVal.valueAsString = _width.baseVal.valueAsString;
			}
			if (x != null)  
			{
				_x.animVal.valueAsString = _x.baseVal.valueAsString;
			}
			if (y != null)  
			{
				_y.animVal.valueAsString = _y.baseVal.valueAsString;  
			}
			_viewBox.animVal.x = _viewBox.baseVal.x;
			_viewBox.animVal.y = _viewBox.baseVal.y;
			_viewBox.animVal.width = _viewBox.baseVal.width;
			_viewBox.animVal.height = _viewBox.baseVal.height;
			
			foreach (System.Xml.XmlNode svgNode in ChildNodes)
			{
				CSVGElement svgElement = svgNode as CSVGElement;
				if (svgElement != null) 
				{
					svgElement.Reset();
				}
			}
		}

		/// <summary>
		/// height of CSVGPatternElement
		/// </summary>
		public ISvgAnimatedLength height
		{
			get { return _height; }
		}

		/// <summary>
		/// patternContentUnits of CSVGPatternElement
		/// </summary>
		/// <value>undefined</value>
		public ISvgAnimatedEnumeration patternContentUnits
		{
			get { return null; }
		}


		/// <summary>
		/// patternTransform of CSVGPatternElement
		/// </summary>
		/// <value>undefined</value>
		public ISvgAnimatedTransformList patternTransform
		{
			get { return null; }
		}


		/// <summary>
		/// patternUnits of CSVGPatternElement
		/// </summary>
		/// <value>undefined</value>
		public ISvgAnimatedEnumeration patternUnits
		{
			get { return null; }
		}


		/// <summary>
		/// preserveAspectRatio of CSVGPatternElement
		/// </summary>
		/// <value>undefined</value>
		public ISvgAnimatedPreserveAspectRatio preserveAspectRatio
		{
			get { return null; }
		}


		/// <summary>
		/// viewBox of CSVGPatternElement
		/// </summary>
		public ISvgAnimatedRect viewBox
		{
			get { return _viewBox; }
		}


		/// <summary>
		/// width of CSVGPatternElement
		/// </summary>
		public ISvgAnimatedLength width
		{
			get { return _width; }
		}


		/// <summary>
		/// x of CSVGPatternElement
		/// </summary>
		public ISvgAnimatedLength x
		{
			get { return _x; }
		}


		/// <summary>
		/// y of CSVGPatternElement
		/// </summary>
		public ISvgAnimatedLength y
		{
			get { return _y; }
		}

	} // CSVGPatternElement
} // SVGDOM
