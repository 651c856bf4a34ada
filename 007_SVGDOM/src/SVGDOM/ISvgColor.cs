/*
 * Declares an SVG color with a color type, an ICC color and an RGB value that is read as
 * System.Drawing.Color but set from strings.
 */
using System.Drawing;

namespace SVGDOM
{
	/// <summary>
	/// SVGColor
	/// </summary>
	public interface ISvgColor
	{
		void setColor(SVGColorType colorType, string rgbColor, string iccColor);
		void setRGBColor(string rgbColor);
		void setRGBColorICCColor(string rgbColor, string iccColor);

		SVGColorType colorType
		{
			get;
		}

		ISvgIccColor iccColor
		{
			get;
		}

		Color rgbColor
		{
			get;
		}
	}
}
