/*
 * Relative smooth cubic segment with read-write floats x, y, x2 and y2.
 */
namespace SVGDOM
{	
	public interface ISvgPathSegCurvetoCubicSmoothRel : ISvgPathSeg
	{
		float x { set; get;}
		float x2 { set; get;}
		float y { set; get;}
		float y2 { set; get;}
	}
}
