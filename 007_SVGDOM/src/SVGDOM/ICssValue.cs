/*
 * Declares a CSS value as settable text plus an unsigned type code.
 */
namespace SVGDOM
{
	public interface ICssValue
	{
		string cssText {
			get;
			set;
		}
		ushort cssValueType
		{
			get;
		}
	}
}
