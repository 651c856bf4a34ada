/*
 * Absolute cubic segment with read-write floats x, y, x1, y1, x2 and y2.
 */
namespace SVGDOM
{	
	public interface ISvgPathSegCurvetoCubicAbs : ISvgPathSeg
	{
		float x { set; get;}
		float x1 { set; get;}
		float x2 { set; get;}
		float y { set; get;}
		float y1 { set; get;}
		float y2 { set; get;}
	}
}
