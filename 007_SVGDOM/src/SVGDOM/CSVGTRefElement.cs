using System.Drawing;
using System.Xml;

namespace SVGDOM
{
	/// <summary>
	/// The tref element: lays out the character data of the element its href points at.
	/// </summary>
	internal class CSVGTRefElement : CSVGTextPositioningElement
	{
		public CSVGTRefElement(string prefix, string localName, string namespaceURI, XmlDocument doc)
			: base(prefix, localName, namespaceURI, doc)
		{
		}

		protected override void LayOutContent(Graphics g)
		{
			XmlElement referenced = OwnerDocument.GetElementById(href.animVal.TrimStart('#'));
			if (referenced != null)
			{
				AddText(g, referenced.InnerText);
			}
		}
	}
}
