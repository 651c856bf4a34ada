/*
 * Absolute line segment with two read-write floats, x and y.
 */
namespace SVGDOM
{	
	public interface ISvgPathSegLinetoAbs : ISvgPathSeg
	{
		float x { set; get;}
		float y { set; get;}
	}
}
