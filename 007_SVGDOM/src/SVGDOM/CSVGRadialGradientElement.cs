/*
 * Represents an SVG radial gradient element whose centre (cx, cy), focal point (fx, fy) and radius
 * r are animated lengths defaulting to 0.5. Load-time attributes set the base values and node
 * changes set the animated values. A value containing '%' is stored as a fraction; any other value
 * goes through the length's string setter. Reset copies each base value into its animated
 * counterpart and resets child elements.
 */
using System;
using System.Xml;
using System.Collections;
using System.Globalization;
using SVGDOM;
using DOM;

namespace SVGDOM
{
	/// <summary>
	/// Summary description for CSVGRadialGradientElement.
	/// </summary>
	internal class CSVGRadialGradientElement : CSVGGradientElement, ISvgRadialGradientElement
	{
		private ISvgAnimatedLength _cx ;
		private ISvgAnimatedLength _cy;
		private ISvgAnimatedLength _fx;
		private ISvgAnimatedLength _fy;
		private ArrayList	_gradientStopList ;
		private ISvgAnimatedLength _r;

		public CSVGRadialGradientElement(string prefix, string localName, string namespaceURI, XmlDocument doc) : base(prefix, localName, namespaceURI, doc)
		{
			_gradientStopList = new ArrayList() ;

			// Each length is created with the axis it is measured along; r is given
			// SVG_ORIENTATION_UNKNOWN.
			_cx = new CSVGAnimatedLength(_ownerSVGElement, SVGOrientation.SVG_ORIENTATION_X);
			_cy = new CSVGAnimatedLength(_ownerSVGElement, SVGOrientation.SVG_ORIENTATION_Y);
			_fx = new CSVGAnimatedLength(_ownerSVGElement, SVGOrientation.SVG_ORIENTATION_X);
			_fy = new CSVGAnimatedLength(_ownerSVGElement, SVGOrientation.SVG_ORIENTATION_Y);
			_r = new  CSVGAnimatedLength(_ownerSVGElement, SVGOrientation.SVG_ORIENTATION_UNKNOWN);

			// 0.5 is the same fraction that a "50%" attribute would produce through the percentage
			// branch below.
			_cx.baseVal.value = 0.5f;
			_cy.baseVal.value = 0.5f;
			_fx.baseVal.value = 0.5f;
			_fy.baseVal.value = 0.5f;
			_r.baseVal.value = 0.5f;
		}

		#region IXmlElement Members
		bool	DOM.IXmlElement.IsEmpty{ get{return this.IsEmpty;} set{this.IsEmpty = value;}}
		#endregion


		#region ISvgRadialGradientElement Members
		internal override SVGResult LoadSVGElementFromXMLNode(string attrName, string attrValue)
		{
			try
			{
				switch (attrName)
				{
					case "cx" :
						// A '%' anywhere selects the fraction branch: "25%" becomes 0.25 after
						// every '%' is removed. "abc%" makes Convert throw, and the catch below
						// reports SVGResult.Exception.
						if(attrValue.IndexOf('%') ==-1)
						{
							// Non-percentage text is handed to the length's own string setter.
							_cx.baseVal.valueAsString = attrValue;
						}
						else
						{
							_cx.baseVal.value = Convert.ToSingle(attrValue.Replace("%", ""), CultureInfo.InvariantCulture)/100.0f;
						}
						break;

					case "cy" :
						if(attrValue.IndexOf('%') ==-1)
						{
							_cy.baseVal.valueAsString = attrValue;
						}
						else
						{
							_cy.baseVal.value = Convert.ToSingle(attrValue.Replace("%", ""), CultureInfo.InvariantCulture)/100.0f;
						}
						break;
					case "fx" :
						if(attrValue.IndexOf('%') ==-1)
						{
							_fx.baseVal.valueAsString = attrValue;
						}
						else
						{
							_fx.baseVal.value = Convert.ToSingle(attrValue.Replace("%", ""), CultureInfo.InvariantCulture)/100.0f;
						}
						break;
					case "fy" :
						if(attrValue.IndexOf('%') ==-1)
						{
							_fy.baseVal.valueAsString = attrValue;
						}
						else
						{
							_fy.baseVal.value = Convert.ToSingle(attrValue.Replace("%", ""), CultureInfo.InvariantCulture)/100.0f;
						}
						break;
					case "r" :
						if(attrValue.IndexOf('%') ==-1)
						{
							_r.baseVal.valueAsString = attrValue;
						}
						else
						{
							_r.baseVal.value = Convert.ToSingle(attrValue.Replace("%", ""), CultureInfo.InvariantCulture)/100.0f;
						}
						break;
					default :
						// Attributes other than the five lengths are handled by the gradient base
						// class.
						return base.LoadSVGElementFromXMLNode(attrName, attrValue);
				}
			}
			catch (Exception ex)
			{
				// The exception is kept for the caller to inspect, and only a status code is
				// returned.
				this.LastException = ex;
				return SVGResult.Exception;
			}
			return SVGResult.OK;
		}


		/// <summary>
		/// Animated values are read as on load: lengths through the length parser, percentages as
		/// fractions.
		/// </summary>
		internal override bool LoadValueOnNodeChange(string attributeName, string attributeValue)
		{
			// Base handling runs first, for every attribute name.
			base.LoadValueOnNodeChange(attributeName, attributeValue); 	 
			switch (attributeName) 	 
			{ 	 
				case "cx" :    
					// There is no try/catch here, so a malformed percentage throws out of this
					// method instead of returning a status.
					if(attributeValue.IndexOf('%') ==-1)
						_cx.animVal.valueAsString = attributeValue;
					else
						_cx.animVal.value = Convert.ToSingle(attributeValue.Replace("%", ""), CultureInfo.InvariantCulture)/100.0f;
					break;    
				case "cy" :    
					if(attributeValue.IndexOf('%') ==-1)
						_cy.animVal.valueAsString = attributeValue;
					else
						_cy.animVal.value = Convert.ToSingle(attributeValue.Replace("%", ""), CultureInfo.InvariantCulture)/100.0f;
					break;    
				case "fx" :    
					if(attributeValue.IndexOf('%') ==-1)
						_fx.animVal.valueAsString = attributeValue;
					else
						_fx.animVal.value = Convert.ToSingle(attributeValue.Replace("%", ""), CultureInfo.InvariantCulture)/100.0f;
					break;    
				case "fy" :    
					if(attributeValue.IndexOf('%') ==-1)
						_fy.animVal.valueAsString = attributeValue;
					else
						_fy.animVal.value = Convert.ToSingle(attributeValue.Replace("%", ""), CultureInfo.InvariantCulture)/100.0f;
					break;    
				case "r" :    
					if(attributeValue.IndexOf('%') ==-1)
						_r.animVal.valueAsString = attributeValue;
					else
						_r.animVal.value = Convert.ToSingle(attributeValue.Replace("%", ""), CultureInfo.InvariantCulture)/100.0f;
					break;    
					
			} 	
			return true; 	 
		}   

		internal override void 	Reset()
		{
			base.Reset();
			// Animated values return to the load-time base values.
			_cx.animVal.value = _cx.baseVal.value;
			_cy.animVal.value = _cy.baseVal.value;
			_fx.animVal.value = _fx.baseVal.value;
			_fy.animVal.value = _fy.baseVal.value;
			_r.animVal.value = _r.baseVal.value;
			// Each child that is a CSVGElement is reset as well; other node types are skipped.
			foreach(XmlNode node in this.ChildNodes)
			{
				CSVGElement elem = node as CSVGElement;
				if(elem != null)
				{
					elem.Reset();
				}
			}
		}

		public ISvgAnimatedLength cx
		{
			get
			{
				return _cx;
			}
		}

		public ISvgAnimatedLength cy
		{
			get
			{
				return _cy;
			}
		}

		public ISvgAnimatedLength fx
		{
			get
			{
				return _fx;
			}
		}

		public ISvgAnimatedLength fy
		{
			get
			{
				return _fy;
			}
		}

		public ISvgAnimatedLength r
		{
			get
			{
				return _r;
			}
		}

		#endregion
	}
}
