/*
 * Pairs a base point list with its animated point list, both get-only.
 */
namespace SVGDOM
{
	public interface ISvgAnimatedPoints
	{
		ISvgPointList animatedPoints
		{
			get;
		}

		ISvgPointList points
		{
			get;
		}
	}
}
