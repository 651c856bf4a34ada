using System.Xml;

namespace SVGDOM
{
	/// <summary>
	/// The tspan element: a run of text with its own style and positions, laid out from where
	/// the text before it ended.
	/// </summary>
	internal class CSVGTSpanElement : CSVGTextPositioningElement
	{
		public CSVGTSpanElement(string prefix, string localName, string namespaceURI, XmlDocument doc)
			: base(prefix, localName, namespaceURI, doc)
		{
		}
	}
}
