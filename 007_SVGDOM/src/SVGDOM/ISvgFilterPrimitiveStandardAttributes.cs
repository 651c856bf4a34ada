/*
 * Shared region lengths and a result string, inherited by most of the FE interfaces here; the
 * interface itself extends ISvgStylable.
 */
namespace SVGDOM
{
	public interface ISvgFilterPrimitiveStandardAttributes : ISvgStylable
	{		
		ISvgAnimatedLength height {get;}
		ISvgAnimatedString result {get;}
		ISvgAnimatedLength width {get;}
		ISvgAnimatedLength x {get;}
		ISvgAnimatedLength y {get;}
	}
}
