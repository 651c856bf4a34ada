/*
 * Declares an SVG document that joins the DOM.IDocument and DOM.IXmlDocument members and adds
 * title, URL, root element and window access.
 */
namespace SVGDOM
{
	/// <summary>
	/// SVGDocument
	/// </summary>
	public interface ISvgDocument : DOM.IDocument, DOM.IXmlDocument
	{
		string title
		{
			get;
		}

		string referrer
		{
			get;set;
		}

		string domain
		{
			get;
		}

		ISvgSvgElement rootElement
		{
			get;
		}

		string URL
		{
			get;
			
		}

		ISvgWindow window
		{
			get;
		}
	}

}
