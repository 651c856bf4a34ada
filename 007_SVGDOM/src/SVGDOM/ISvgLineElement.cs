/*
 * Line shape contract with four animated lengths, x1, y1, x2 and y2, plus the shared shape mixins,
 * mouse events included.
 */
namespace SVGDOM
{	
	public interface ISvgLineElement : ISvgElement, ISvgTests, ISvgLangSpace, ISvgExternalResourcesRequired, ISvgStylable, ISvgTransformable, ISvgLocatable, DOM.IElement, DOM.INode, Extended.MouseEvents
	{
		ISvgAnimatedLength x1 {get;}
		ISvgAnimatedLength x2 {get;}
		ISvgAnimatedLength y1 {get;}
		ISvgAnimatedLength y2 {get;}
	}
}
