/*
 * Pairs base and animated length lists through get-only properties.
 */
namespace SVGDOM
{
	public interface ISvgAnimatedLengthList
	{
		ISvgLengthList animVal
		{
			get;
		}

		ISvgLengthList baseVal
		{
			get;
		}
	}
}
