/*
 * Pairs a base angle with its animated angle; neither property can be reassigned.
 */
namespace SVGDOM
{
	public interface ISvgAnimatedAngle
	{
		ISvgAngle animVal
		{
			get;
		}

		ISvgAngle baseVal
		{
			get;
		}
	}
}
