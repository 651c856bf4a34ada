/*
 * A read-write pair made of an align enumeration and a meetOrSlice enumeration.
 */
namespace SVGDOM
{ 
	public interface ISvgPreserveAspectRatio
	{
		SVGPreserveAspectRatioType align
		{
			set;
			get;
		}
		SVGMeetOrSliceType meetOrSlice
		{
			set;
			get;
		}
	}
}
