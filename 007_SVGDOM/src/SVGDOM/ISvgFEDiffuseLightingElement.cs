/*
 * Filter primitive contract with one animated string input and animated numbers for the diffuse
 * constant, the surface scale and each axis's kernel unit length.
 */
namespace SVGDOM
{
	public interface ISvgFEDiffuseLightingElement : ISvgElement, ISvgFilterPrimitiveStandardAttributes, ISvgStylable, DOM.IElement, DOM.INode
	{		
		ISvgAnimatedNumber diffuseConstant {get;}		
		ISvgAnimatedString in1 {get;}
		ISvgAnimatedNumber kernelUnitLengthX {get;}
		ISvgAnimatedNumber kernelUnitLengthY {get;}
		ISvgAnimatedNumber surfaceScale {get;}
	}
}
