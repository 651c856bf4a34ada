/*
 * Declares a timed animation element that reports its start, current and duration times and
 * exposes its target element.
 */
namespace SVGDOM
{
	public interface ISvgAnimationElement : ISvgElement,
											DOM.IElement,
											DOM.IXmlElement, 
											ISvgTests,
											ISvgExternalResourcesRequired,
											IElementTimeControl
	{
		float getCurrentTime();
		float getSimpleDuration();
		float getStartTime();
		
		ISvgElement targetElement { get; }
	}
}
