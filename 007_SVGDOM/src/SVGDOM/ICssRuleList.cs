/*
 * Declares an indexed list of CSS rules with an unsigned length.
 */
namespace SVGDOM
{
	public interface ICssRuleList
	{
		ICssRule item(ulong index);
		
		ulong length { get; }
	}
}
