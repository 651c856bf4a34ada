/*
 * Light element contract exposing animated numbers x, y and z, a pointsAt value for each axis, a
 * specular exponent and a limiting cone angle, and no filter-primitive attributes.
 */
namespace SVGDOM
{
	public interface ISvgFESpotLightElement : ISvgElement, DOM.IElement, DOM.INode
	{
		
		ISvgAnimatedNumber limitingConeAngle {get;}
		ISvgAnimatedNumber pointsAtX {get;}
		ISvgAnimatedNumber pointsAtY {get;}
		ISvgAnimatedNumber pointsAtZ {get;}
		ISvgAnimatedNumber specularExponent {get;}
		ISvgAnimatedNumber x {get;}
		ISvgAnimatedNumber y {get;}
		ISvgAnimatedNumber z {get;}

	}
}
