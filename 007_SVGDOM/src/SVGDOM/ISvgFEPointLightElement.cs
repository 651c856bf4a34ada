/*
 * Light element contract exposing three animated numbers, x, y and z, and no primitive attributes.
 */
namespace SVGDOM
{
	public interface ISvgFEPointLightElement : ISvgElement, DOM.IElement, DOM.INode
	{		
		ISvgAnimatedNumber x {get;}
		ISvgAnimatedNumber y {get;}
		ISvgAnimatedNumber z {get;}
	}
}
