/*
 * Pairs base and animated aspect ratio settings through get-only properties.
 */
namespace SVGDOM
{
	public interface ISvgAnimatedPreserveAspectRatio
	{
		ISvgPreserveAspectRatio animVal
		{
			get;
		}

		ISvgPreserveAspectRatio baseVal
		{
			get;
		}
	}
}
