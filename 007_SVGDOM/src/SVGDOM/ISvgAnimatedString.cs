/*
 * Pairs base and animated strings, and both can be set.
 */
namespace SVGDOM
{
	public interface ISvgAnimatedString
	{
		string animVal
		
		{
			get;
			set;
		}

		string baseVal
		{
			get;
			set;
		}
	}
}
