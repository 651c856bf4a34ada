/*
 * Pairs base and animated boolean values, and both can be set.
 */
namespace SVGDOM
{
	public interface ISvgAnimatedBoolean
	{
		bool animVal
		{
			get;
			set;
		}

		bool baseVal
		{
			get;
			set;
		}
	}
}
