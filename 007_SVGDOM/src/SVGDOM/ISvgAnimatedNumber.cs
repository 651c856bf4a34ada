/*
 * Pairs base and animated float values, and both can be set.
 */
namespace SVGDOM
{
	public interface ISvgAnimatedNumber
	{
		float animVal
		{
			get;
			set;
		}

		float baseVal
		{
			get;
			set;
		}
	}
}
