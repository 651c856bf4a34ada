/*
 * Filter primitive contract with one animated string input and two animated numbers, dx and dy.
 */
namespace SVGDOM
{
	public interface ISvgFEOffsetElement : ISvgElement, ISvgFilterPrimitiveStandardAttributes, ISvgStylable, DOM.IElement, DOM.INode
	{
		
		ISvgAnimatedNumber dx {get;}
		ISvgAnimatedNumber dy {get;}
		ISvgAnimatedString in1 {get;}
	}
}
