/*
 * Pairs base and animated long values; only the base value can be set.
 */
namespace SVGDOM
{
	public interface ISvgAnimatedInteger
	{
		long animVal
		{
			get;
		}

		long baseVal
		{
			get;
			set;
		}
	}
}
