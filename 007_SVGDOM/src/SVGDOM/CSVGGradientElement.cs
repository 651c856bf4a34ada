/*
 * Holds the attributes shared by gradient elements: an href, the gradient units, and a gradient
 * transform parsed into the inherited transform list. Attributes arrive one at a time through
 * LoadSVGElementFromXMLNode, which fills base values. Reset then copies base values to animated
 * values and resets child elements.
 */
using System;
using System.Xml;

namespace SVGDOM
{
	/// <summary>
	/// SVGGradientElement class.
	/// </summary>
	internal class CSVGGradientElement : CSVGTransformableObject, ISvgGradientElement
	{
		private CSVGAnimatedEnumeration _gradientUnits; // SVGUnitTypes
		private ISvgAnimatedString _href;
		private ISvgAnimatedEnumeration _spreadMethod;
			
		// internal
		internal CSVGGradientElement(string prefix, string localName, string namespaceURI, XmlDocument doc):base(prefix,localName,namespaceURI,doc)
		{
			_href = new CSVGAnimatedString();
			_gradientUnits = new CSVGAnimatedEnumeration();
			// Stays unknown when the element has no gradientUnits attribute.
			_gradientUnits.m_baseVal = (int)SVGUnitTypes.SVG_UNIT_TYPE_UNKNOWN;
			_spreadMethod = null;
		}

		internal override SVGResult LoadSVGElementFromXMLNode(string attrName, string attrValue)
		{
			try
			{
				switch(attrName)
				{
					case "href":
					case "xlink:href":
						_href.baseVal  = attrValue;
						break;
					case "gradientUnits":
						// Any value other than userSpaceOnUse yields objectBoundingBox:
						// "objectBoundingBox" and "foo" both give SVG_UNIT_TYPE_OBJECTBOUNDINGBOX.
						_gradientUnits.baseVal = (int)SVGUnitTypes.SVG_UNIT_TYPE_OBJECTBOUNDINGBOX; // default value...
						if (attrValue == "userSpaceOnUse")
							_gradientUnits.baseVal = (int)SVGUnitTypes.SVG_UNIT_TYPE_USERSPACEONUSE;
						break;
					case "gradientTransform":
						// The parsed transform is stored in the base transform list inherited from
						// CSVGTransformableObject.
						LoadValuesFromTransform(attrValue,_transform.baseVal as CSVGTransformList);
						break;
					default:
						// Names not handled here, such as id or style attributes, fall through to
						// the base class, which returns its own result.
						return base.LoadSVGElementFromXMLNode(attrName,attrValue);
				}
				return SVGResult.OK;
			}
			catch(Exception ex)
			{
				LastException = ex;
				return SVGResult.Exception;
			}
		}

		internal override void Reset()
		{
			base.Reset ();
			_href.animVal = _href.baseVal;
			_gradientUnits.m_animVal = _gradientUnits.m_baseVal;
			// Reset all childNodes...
			foreach(XmlNode node in this.ChildNodes)
			{
				CSVGElement elem = node as CSVGElement;
				if (elem != null)
					elem.Reset();
			}
		}

		// ISvgGradientElement
		public ISvgAnimatedTransformList gradientTransform {get {return null;}}
		public ISvgAnimatedEnumeration gradientUnits {get {return _gradientUnits;}}
		public ISvgAnimatedString href {get {return _href;}}
		public ISvgAnimatedEnumeration spreadMethod {get {return _spreadMethod;}}
	}
}
