/*
 * Base gradient contract with an animated transform list and animated units and spreadMethod
 * enumerations; the linear and radial gradient interfaces extend it.
 */
namespace SVGDOM
{
	public interface ISvgGradientElement : ISvgElement, ISvgURIReference, ISvgExternalResourcesRequired, ISvgStylable, DOM.IElement, DOM.INode
	{		
		ISvgAnimatedTransformList gradientTransform {get;}
		ISvgAnimatedEnumeration gradientUnits {get;}
		ISvgAnimatedEnumeration spreadMethod {get;}
	}
}
