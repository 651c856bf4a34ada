/*
 * Relative vertical line segment with one read-write float, y.
 */
namespace SVGDOM
{ 
	public interface ISvgPathSegLinetoVerticalRel : ISvgPathSeg
	{
		float y { set; get;}
	}
}
