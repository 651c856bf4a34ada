/*
 * Filter primitive contract with one animated string input, an animated type enumeration and an
 * animated number list of values.
 */
namespace SVGDOM
{
	public interface ISvgFEColorMatrixElement : ISvgElement, ISvgFilterPrimitiveStandardAttributes, ISvgStylable, DOM.IElement, DOM.INode
	{		
		ISvgAnimatedString in1 {get;}
		ISvgAnimatedEnumeration type {get;}
		ISvgAnimatedNumberList values {get;}
	}
}
