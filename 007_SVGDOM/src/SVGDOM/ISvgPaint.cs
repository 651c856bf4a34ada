/*
 * Extends ISvgColor; paintType and uri are read-only here, so changes to them go through setPaint
 * or setUri.
 */
namespace SVGDOM
{	
	public interface ISvgPaint : ISvgColor
	{		
		void setPaint( SVGPaintType paintType, string uri, string rgbColor, string iccColor);
		void setUri(string uri);

		SVGPaintType paintType { get;}
		string uri  { get;}
	}
}
