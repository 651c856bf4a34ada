/*
 * Declares a style declaration that is edited as whole text or property by property, with a
 * priority.
 */
namespace SVGDOM
{
	public interface ICssStyleDeclaration
	{
		string cssText {
			get;
			set;
		}

		string getPropertyValue(string propertyName);
		string removeProperty(string propertyName);
		void setProperty(string propertyName, string value, string priority);
	}
}
