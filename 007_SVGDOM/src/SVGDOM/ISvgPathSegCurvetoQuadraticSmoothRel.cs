/*
 * Relative smooth quadratic segment with only read-write floats x and y.
 */
namespace SVGDOM
{	
	public interface ISvgPathSegCurvetoQuadraticSmoothRel : ISvgPathSeg
	{
		float x { set; get;}
		float y { set; get;}
	}
}
