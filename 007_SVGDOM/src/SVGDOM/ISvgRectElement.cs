/*
 * Rectangle shape contract with six animated lengths, x, y, width, height, rx and ry, plus test,
 * styling, transform, locating and mouse-event mixins.
 */
namespace SVGDOM
{
	public interface ISvgRectElement : ISvgElement, ISvgTests, ISvgLangSpace, ISvgExternalResourcesRequired, ISvgStylable, ISvgTransformable, ISvgLocatable, DOM.IElement, DOM.INode, Extended.MouseEvents
	{		
		ISvgAnimatedLength height {get;}
		ISvgAnimatedLength rx {get;}
		ISvgAnimatedLength ry {get;}
		ISvgAnimatedLength width {get;}
		ISvgAnimatedLength x {get;}
		ISvgAnimatedLength y {get;}
	}
}
