/*
 * Absolute horizontal line segment with one read-write float, x.
 */
namespace SVGDOM
{	
	public interface ISvgPathSegLinetoHorizontalAbs : ISvgPathSeg
	{
		float x { set; get;}
	}
}
