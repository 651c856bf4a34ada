/*
 * Declares a style sheet whose rules are inserted and deleted by unsigned index.
 */
namespace SVGDOM
{
	public interface ICssStyleSheet
	{
		void deleteRule(ulong index);
		ulong insertRule(string rule, ulong index);

		ICssRuleList cssRules
		{
			get;
		}

		ICssRule ownerRule
		{
			get;
		}
	}
}
