/*
 * Element contract for a positioned box, with animated x, y, width and height lengths plus test,
 * language, styling, transform and locating mixins.
 */
namespace SVGDOM
{
	using DOM;
	
	public interface ISvgForeignObjectElement : ISvgElement, ISvgTests, ISvgLangSpace, ISvgExternalResourcesRequired, ISvgStylable, ISvgTransformable, ISvgLocatable, IElement, INode
	{
		ISvgAnimatedLength height {get;}
		ISvgAnimatedLength width {get;}
		ISvgAnimatedLength x {get;}
		ISvgAnimatedLength y {get;}
	}
}
