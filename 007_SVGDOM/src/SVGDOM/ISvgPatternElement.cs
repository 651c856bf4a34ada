/*
 * Pattern contract with an animated x, y, width and height region, an animated transform list,
 * separate unit enumerations for the pattern and its content, and view-box fitting through
 * ISvgFitToViewBox.
 */
namespace SVGDOM
{
	public interface ISvgPatternElement : ISvgElement, ISvgURIReference, ISvgTests, ISvgLangSpace, ISvgExternalResourcesRequired, ISvgStylable, ISvgFitToViewBox, DOM.IElement, DOM.INode
	{
		ISvgAnimatedLength height {get;}
		ISvgAnimatedEnumeration patternContentUnits {get;}
		ISvgAnimatedTransformList patternTransform {get;}
		ISvgAnimatedEnumeration patternUnits {get;}
		ISvgAnimatedLength width {get;}
		ISvgAnimatedLength x {get;}
		ISvgAnimatedLength y {get;}
	}
}
