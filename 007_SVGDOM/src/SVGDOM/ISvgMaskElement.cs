/*
 * Mask contract with an animated x, y, width and height region and two unit enumerations, one for
 * the mask and one for its content.
 */
namespace SVGDOM
{	
	public interface ISvgMaskElement : ISvgElement, ISvgTests, ISvgLangSpace, ISvgExternalResourcesRequired, ISvgStylable, DOM.IElement, DOM.INode
	{
		ISvgAnimatedLength height {get;}
		ISvgAnimatedEnumeration maskContentUnits {get;}
		ISvgAnimatedEnumeration maskUnits {get;}
		ISvgAnimatedLength width {get;}
		ISvgAnimatedLength x {get;}
		ISvgAnimatedLength y {get;}
	}
}
