/*
 * Declares a circle element with animated lengths for the center x, center y and radius, plus
 * styling, transforms and mouse events.
 */
namespace SVGDOM
{
	public interface ISvgCircleElement : ISvgElement,
						  DOM.IElement,
						  DOM.IXmlElement,
						  ISvgTests,
						  ISvgLangSpace,
						  ISvgExternalResourcesRequired,
						  ISvgStylable,
						  ISvgTransformable,
						  ISvgLocatable,
						  SVGDOM.Extended.MouseEvents
	{
		ISvgAnimatedLength cx
		{
			get;
		}
		ISvgAnimatedLength cy
		{
			get;
		}
		ISvgAnimatedLength r
		{
			get;
		}
	}
}
