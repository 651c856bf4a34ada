/*
 * Gradient contract that adds animated lengths x1, x2, y1 and y2; the other interfaces it lists
 * are already inherited through ISvgGradientElement.
 */
namespace SVGDOM
{	
	public interface ISvgLinearGradientElement : ISvgGradientElement, ISvgElement, ISvgURIReference, ISvgExternalResourcesRequired, ISvgStylable, DOM.IElement, DOM.INode
	{		
		ISvgAnimatedLength x1 {get;}
		ISvgAnimatedLength x2 {get;}
		ISvgAnimatedLength y1 {get;}
		ISvgAnimatedLength y2 {get;}
	}
}
