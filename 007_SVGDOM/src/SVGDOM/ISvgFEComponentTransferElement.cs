/*
 * Filter primitive contract whose only own member is the animated string input in1.
 */
namespace SVGDOM
{
	public interface ISvgFEComponentTransferElement : ISvgElement, ISvgFilterPrimitiveStandardAttributes, ISvgStylable, DOM.IElement, DOM.INode
	{		
		ISvgAnimatedString in1 {get;}
	}
}
