/*
 * Declares a CSS rule with editable text, its parent rule and style sheet, and a type code.
 */
namespace SVGDOM
{
	public interface ICssRule
	{
		string cssText {
			get;
			set;
		}
		
		ICssRule parentRule {
			get;
		}
		
		ICssStyleSheet parentStyleSheet {
			get;
		}
		
		ushort type {
			get;
		}
	}
}
