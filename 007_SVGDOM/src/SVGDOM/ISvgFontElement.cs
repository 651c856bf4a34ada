namespace SVGDOM
{
	/// <summary>
	/// The font element: an SVG font.
	/// </summary>
	public interface ISvgFontElement : ISvgElement
	{
	}
}
