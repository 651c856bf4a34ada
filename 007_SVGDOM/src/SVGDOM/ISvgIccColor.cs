/*
 * Color contract that pairs a read-write profile name string with a read-only number list.
 */
namespace SVGDOM
{	
	public interface ISvgIccColor
	{
		string colorProfile
		{
			set;
			get;
		}
		ISvgNumberList colors {get;}
	}
}
