/*
 * Filter primitive contract combining two animated string inputs, in1 and in2, with four animated
 * numbers k1 to k4 and an animated enumeration, operator_.
 */
namespace SVGDOM
{
	public interface ISvgFECompositeElement : ISvgElement, ISvgFilterPrimitiveStandardAttributes, ISvgStylable, DOM.IElement, DOM.INode
	{
		
		ISvgAnimatedString in1 {get;}
		ISvgAnimatedString in2 {get;}
		ISvgAnimatedNumber k1 {get;}
		ISvgAnimatedNumber k2 {get;}
		ISvgAnimatedNumber k3 {get;}
		ISvgAnimatedNumber k4 {get;}
		ISvgAnimatedEnumeration operator_ {get;}
	}
}
