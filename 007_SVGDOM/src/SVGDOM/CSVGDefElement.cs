using System.Drawing;
using System.Windows.Forms;
using System.Xml;

using SVGDOM.Internal;

namespace SVGDOM
{
	internal class CSVGDefElement :CSVGElement
	{
		public CSVGDefElement(string prefix, string localName, string namespaceURI, XmlDocument doc):base(prefix, localName, namespaceURI, doc)
		{
		}

		/// <summary>
		/// Definitions are never painted; a null Graphics marks the parsing pass, when children
		/// build the paths and rectangles that are used later by reference.
		/// </summary>
		internal override void OnDraw(System.Drawing.Graphics g)
		{
			// when the document is parsed we call OnDraw with a NULL graphics, when this happens we must process parsing
			// all those embedded 'defs' and shapes to build paths, rectangles and irectangles for future reference.
			if(g==null)
			{
				Draw(this, g);
			}
		}
		internal override void Reset()
		{
			base.Reset();
			// Reset all the child nodes
			foreach(System.Xml.XmlNode node in ChildNodes)
			{
				CSVGElement	element		= node as CSVGElement;
				if(element != null)
					element.Reset();
			}
		}
	}
}
