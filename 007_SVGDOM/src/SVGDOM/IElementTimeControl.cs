/*
 * Declares starting and ending an element now or after a float offset, each call returning a bool.
 */
namespace SVGDOM
{
	/// <summary>
	/// SVGElementTimeControl
	/// </summary>
	public interface IElementTimeControl
	{
		bool beginElement();
		bool beginElementAt(float offset);
		bool endElement();
		bool endElementAt(float offset);
	}
}
