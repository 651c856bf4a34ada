/*
 * Absolute vertical line segment with one read-write float, y.
 */
namespace SVGDOM
{	
	public interface ISvgPathSegLinetoVerticalAbs : ISvgPathSeg
	{
		float y { set; get;}
	}
}
