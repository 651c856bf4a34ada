/*
 * Pairs base and animated number lists through get-only properties.
 */
namespace SVGDOM
{
	public interface ISvgAnimatedNumberList
	{
		ISvgNumberList animVal {
			get;
		}
		
		ISvgNumberList baseVal
		{
			get;
		}
	}
}
