/*
 * Walks an XML node tree depth-first from a given root. It calls OnDraw(null) only on nodes that
 * are animation elements and leaves all other elements undrawn.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.Xml;

using SVGDOM;

namespace SVGVIEW
{
	/// <summary>
	/// Wrapper class for SVG Document.
	/// </summary>
	internal class DrawSVG {
		public DrawSVG() {
		}

		
		internal System.Drawing.Rectangle zoomRect = System.Drawing.Rectangle.Empty;
		internal Control _SVGControl;
		
		//SVG document
		private CSVGDocument _svgDoc;
		private CSVGSVGElement _svgRootElement;

		internal bool m_bHas2DObjects = false;

		void AnimateNodes(System.Xml.XmlNode parentNode) {
			foreach (System.Xml.XmlNode node in parentNode.ChildNodes)
				AnimateChildNode(node);
		}
		/// <summary>
		/// A node is drawn only when it is both a CSVGElement and a CSVGAnimationElement. Recursion
		/// into its children happens either way.
		/// </summary>
		void AnimateChildNode(System.Xml.XmlNode node) {
			CSVGElement elem = node as CSVGElement;
         CSVGAnimationElement animElem = node as CSVGAnimationElement;
         if (elem!=null && animElem!=null)
              elem.OnDraw(null);
         if (node.HasChildNodes)
 				AnimateNodes(node);
		}
		internal void AnimateRootNode(System.Xml.XmlNode node) {
			AnimateNodes(node);
		}
	}
}
