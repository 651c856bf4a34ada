/*
 * Child element contract exposing only an animated string input, with no filter-primitive standard
 * attributes.
 */
namespace SVGDOM
{
	public interface ISvgFEMergeNodeElement : ISvgElement, DOM.IElement, DOM.INode
	{		
		ISvgAnimatedString in1 {get;}		
	}
}
