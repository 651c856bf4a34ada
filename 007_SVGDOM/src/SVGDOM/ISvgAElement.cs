/*
 * Declares an SVG link element: a stylable, transformable element with a URI reference and an
 * animated target string.
 */
namespace SVGDOM
{
	/// <summary>
	/// SVGAElement
	/// </summary>
	public interface ISvgAElement : 
			ISvgElement,
			DOM.IElement,
			DOM.IXmlElement,
			ISvgURIReference,
			ISvgTests,
			ISvgLangSpace,
			ISvgExternalResourcesRequired,
			ISvgStylable,
			ISvgTransformable,
			ISvgLocatable
	{
		ISvgAnimatedString target
		{
			get;
		}
	}
}
