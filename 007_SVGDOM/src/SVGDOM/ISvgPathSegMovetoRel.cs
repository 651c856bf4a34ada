/*
 * Relative move segment with two read-write floats, x and y.
 */
namespace SVGDOM
{ 
	public interface ISvgPathSegMovetoRel : ISvgPathSeg
	{
		float x { set; get;}
		float y { set; get;}
	}
}
