/*
 * Filter primitive contract that declares no in1 member; it exposes a base frequency for each
 * axis, an integer octave count, a seed number, and stitchTiles and type enumerations.
 */
namespace SVGDOM
{
	public interface ISvgFETurbulenceElement : ISvgElement, ISvgFilterPrimitiveStandardAttributes, ISvgStylable, DOM.IElement, DOM.INode
	{		
		ISvgAnimatedNumber baseFrequencyX {get;}
		ISvgAnimatedNumber baseFrequencyY {get;}
		ISvgAnimatedInteger numOctaves {get;}
		ISvgAnimatedNumber seed {get;}
		ISvgAnimatedEnumeration stitchTiles {get;}
		ISvgAnimatedEnumeration type {get;}
	}
}
