/*
 * Filter primitive contract with two animated string inputs, in1 and in2, plus an animated mode
 * enumeration.
 */
namespace SVGDOM
{
	public interface ISvgFEBlendElement : ISvgElement, ISvgFilterPrimitiveStandardAttributes, ISvgStylable, DOM.IElement, DOM.INode
	{
		
		ISvgAnimatedString in1 {get;}
		ISvgAnimatedString in2 {get;}
		ISvgAnimatedEnumeration mode {get;}
	}
}
