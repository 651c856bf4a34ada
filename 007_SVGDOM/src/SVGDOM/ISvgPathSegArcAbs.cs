/*
 * Absolute arc segment with read-write floats x, y, r1, r2 and angle, and two boolean flags.
 */
namespace SVGDOM
{ 
	public interface ISvgPathSegArcAbs : ISvgPathSeg
	{
		float angle { set; get;}
		bool largeArcFlag { set; get;}
		float r1 { set; get;}
		float r2 { set; get;}
		bool sweepFlag { set; get;}
		float x { set; get;}
		float y { set; get;}
	}
}
