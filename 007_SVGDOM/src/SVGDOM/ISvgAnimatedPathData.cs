/*
 * Exposes path segments in four forms: base or animated, each either raw or normalized.
 */
namespace SVGDOM
{
	public interface ISvgAnimatedPathData
	{
		ISvgPathSegList animatedNormalizedPathSegList
		{
			get;
		}

		ISvgPathSegList animatedPathSegList
		{
			get;
		}

		ISvgPathSegList normalizedPathSegList
		{
			get;
		}

		ISvgPathSegList pathSegList
		{
			get;
		}
	}
}
