/*
 * Relative quadratic segment with read-write floats x, y, x1 and y1.
 */
namespace SVGDOM
{	
	public interface ISvgPathSegCurvetoQuadraticRel : ISvgPathSeg
	{
		float x { set; get;}
		float x1 { set; get;}
		float y { set; get;}
		float y1 { set; get;}
	}
}
