/*
 * Filter primitive contract with one animated string input plus animated numbers for the specular
 * constant, the specular exponent and the surface scale.
 */
namespace SVGDOM
{
	public interface ISvgFESpecularLightingElement : ISvgElement, ISvgFilterPrimitiveStandardAttributes, ISvgStylable, DOM.IElement, DOM.INode
	{
		
		ISvgAnimatedString in1 {get;}
		ISvgAnimatedNumber specularConstant {get;}
		ISvgAnimatedNumber specularExponent {get;}
		ISvgAnimatedNumber surfaceScale {get;}
	}
}
