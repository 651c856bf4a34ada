/*
 * Light element contract with animated azimuth and elevation numbers, and no filter-primitive
 * attributes.
 */
namespace SVGDOM
{
	public interface ISvgFEDistantLightElement : ISvgElement, DOM.IElement, DOM.INode
	{
		
		ISvgAnimatedNumber azimuth {get;}
		ISvgAnimatedNumber elevation {get;}

	}
}
