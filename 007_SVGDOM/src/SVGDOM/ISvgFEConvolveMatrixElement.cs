/*
 * Filter primitive contract grouping a kernel's settings: an animated number list kernelMatrix,
 * integer orders and targets per axis, separate X and Y kernel unit lengths, bias, divisor, an
 * edgeMode enumeration and a preserveAlpha flag.
 */
namespace SVGDOM
{
	public interface ISvgFEConvolveMatrixElement : ISvgElement, ISvgFilterPrimitiveStandardAttributes, ISvgStylable, DOM.IElement, DOM.INode
	{		
		ISvgAnimatedNumber bias {get;}
		ISvgAnimatedNumber divisor {get;}
		ISvgAnimatedEnumeration edgeMode {get;}
		ISvgAnimatedNumberList kernelMatrix {get;}
		ISvgAnimatedNumber kernelUnitLengthX {get;}
		ISvgAnimatedNumber kernelUnitLengthY {get;}
		ISvgAnimatedInteger orderX {get;}
		ISvgAnimatedInteger orderY {get;}
		ISvgAnimatedBoolean preserveAlpha {get;}
		ISvgAnimatedInteger targetX {get;}
		ISvgAnimatedInteger targetY {get;}
	}
}
