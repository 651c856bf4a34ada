/*
 * Pairs a base rectangle with its animated rectangle, both get-only.
 */
namespace SVGDOM
{
	public interface ISvgAnimatedRect
	{
		ISvgRect animVal
		{
			get;
		}

		ISvgRect baseVal
		{
			get;
		}
	}
}
