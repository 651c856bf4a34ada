/*
 * Filter primitive contract whose only own member is the animated string input in1.
 */
namespace SVGDOM
{
	public interface ISvgFETileElement : ISvgElement, ISvgFilterPrimitiveStandardAttributes, ISvgStylable, DOM.IElement, DOM.INode
	{		
		ISvgAnimatedString in1 {get;}
	}
}
