/*
 * Filter primitive contract with one animated string input, an animated operator_ enumeration, and
 * an animated radius for each axis.
 */
namespace SVGDOM
{
	public interface ISvgFEMorphologyElement : ISvgElement, ISvgFilterPrimitiveStandardAttributes, ISvgStylable, DOM.IElement, DOM.INode
	{
		
		ISvgAnimatedString in1 {get;}
		ISvgAnimatedEnumeration operator_ {get;}
		ISvgAnimatedNumber radiusX {get;}
		ISvgAnimatedNumber radiusY {get;}
	}
}
