/*
 * Filter primitive contract taking two animated string inputs, an animated scale number and one
 * animated channel selector enumeration for each axis.
 */
namespace SVGDOM
{
	public interface ISvgFEDisplacementMapElement : ISvgElement, ISvgFilterPrimitiveStandardAttributes, ISvgStylable, DOM.IElement, DOM.INode
	{
		
		ISvgAnimatedString in1 {get;}		
		ISvgAnimatedString in2 {get;}		
		ISvgAnimatedNumber scale {get;}		
		ISvgAnimatedEnumeration xChannelSelector {get;}
		ISvgAnimatedEnumeration yChannelSelector {get;}
	}
}
