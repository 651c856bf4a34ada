/*
 * Handles a font element that adds no attributes of its own. Attribute loading goes to the
 * stylable base, and any exception is stored in LastException and reported as SVGResult.Exception.
 * Reset resets the base, then each child element.
 */
using System;
using System.Xml;

namespace SVGDOM
{
	/// <summary>
	/// SVGFontElement feature set.
	/// </summary>
	internal class CSVGFontElement : CSVGStylableObject, ISvgFontElement
	{
		//internal
		public CSVGFontElement(string prefix, string localName, string namespaceURI, XmlDocument doc):base(prefix,localName,namespaceURI,doc)
		{
			//EMPTY
		}
		internal override SVGResult LoadSVGElementFromXMLNode(string attrName, string attrValue)
		{
			try
			{
				SVGResult result = base.LoadSVGElementFromXMLNode(attrName,attrValue);
				if (result != SVGResult.OK)
					return result;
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
			// Reset all childNodes...
			foreach(XmlNode node in this.ChildNodes)
			{
				// Children that are not CSVGElement, such as text or comment nodes, are skipped.
				CSVGElement elem = node as CSVGElement;
				if (elem != null)
					elem.Reset();
			}
		}

		// ISvgExternalResourcesRequired
		public ISvgAnimatedBoolean externalResourcesRequired {get {return null;}}
	}
}
