/*
 * Wraps one read-write float; this is the item type that ISvgNumberList stores.
 */
namespace SVGDOM
{	
	public interface ISvgNumber
	{
		float value
		{
			set;
			get;
		}
	}
}
