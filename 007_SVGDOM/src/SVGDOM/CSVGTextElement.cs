using System.Drawing;
using System.Xml;

namespace SVGDOM
{
	/// <summary>
	/// The text element: starts a new text layout at the origin of its user space.
	/// </summary>
	internal class CSVGTextElement : CSVGTextPositioningElement
	{
		public CSVGTextElement(string prefix, string localName, string namespaceURI, XmlDocument doc)
			: base(prefix, localName, namespaceURI, doc)
		{
		}

		protected override void StartLayout()
		{
			CSVGTextPositioningElement._currentPoint = new PointF(0f, 0f);
			CSVGTextPositioningElement._currentCharacterPosition = 0;
		}
	}
}
