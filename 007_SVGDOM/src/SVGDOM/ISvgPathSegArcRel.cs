/*
 * Relative arc segment with the same read-write members as ISvgPathSegArcAbs.
 */
namespace SVGDOM
{	
	public interface ISvgPathSegArcRel : ISvgPathSeg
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
