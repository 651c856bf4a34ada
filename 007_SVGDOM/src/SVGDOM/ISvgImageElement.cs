/*
 * Image element contract with animated x, y, width and height lengths and an aspect-ratio setting,
 * plus URI, test, language, resource, styling, transform, locating and Extended.MouseEvents
 * mixins.
 */
namespace SVGDOM
{	
	public interface ISvgImageElement : ISvgElement, ISvgURIReference, ISvgTests, ISvgLangSpace, ISvgExternalResourcesRequired, ISvgStylable, ISvgTransformable, ISvgLocatable, DOM.IElement, DOM.INode, Extended.MouseEvents
	{		
		ISvgAnimatedLength height {get;}
		ISvgAnimatedPreserveAspectRatio preserveAspectRatio {get;}
		ISvgAnimatedLength width {get;}
		ISvgAnimatedLength x {get;}
		ISvgAnimatedLength y {get;}
	}
}
