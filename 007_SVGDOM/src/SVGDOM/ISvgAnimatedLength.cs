/*
 * Pairs a base length with its animated length, both through get-only properties.
 */
namespace SVGDOM
{
	public interface ISvgAnimatedLength
	{
		ISvgLength animVal
		{
			get;
		}

		ISvgLength baseVal
		{
			get;
		}
	}
}
