/*
 * Pairs base and animated transform lists through get-only properties.
 */
namespace SVGDOM
{
	public interface ISvgAnimatedTransformList
	{
		ISvgTransformList animVal
		{
			get;
		}

		ISvgTransformList baseVal
		{
			get;
		}
	}
}
