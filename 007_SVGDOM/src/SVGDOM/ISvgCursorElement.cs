/*
 * Declares a cursor element positioned by animated x and y lengths, with a URI reference.
 */
namespace SVGDOM
{
	public interface ISvgCursorElement : ISvgElement,
						  DOM.IElement,
						  DOM.IXmlElement,
						  ISvgURIReference,
						  ISvgTests,
						  ISvgExternalResourcesRequired
	{
		ISvgAnimatedLength x
		{
			get;
		}
		
		ISvgAnimatedLength y
		{
			get;
		}
	}
}
