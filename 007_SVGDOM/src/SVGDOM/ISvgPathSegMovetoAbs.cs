/*
 * Absolute move segment with two read-write floats, x and y.
 */
namespace SVGDOM
{	
	public interface ISvgPathSegMovetoAbs : ISvgPathSeg
	{
		float x { set; get;}
		float y { set; get;}
	}
}
