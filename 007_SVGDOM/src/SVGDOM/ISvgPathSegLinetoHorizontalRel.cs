/*
 * Relative horizontal line segment with one read-write float, x.
 */
namespace SVGDOM
{ 
	public interface ISvgPathSegLinetoHorizontalRel : ISvgPathSeg
	{
		float x { set; get;}
	}
}
