/*
 * Exposes six rendering-intent codes as read-only ushort properties rather than constants, so each
 * implementation supplies the values.
 */
namespace SVGDOM
{	
	public interface ISvgRenderingIntent
	{
		ushort RENDERING_INTENT_ABSOLUTE_COLORIMETRIC { get;}

		ushort RENDERING_INTENT_AUTO {get;}

		ushort RENDERING_INTENT_PERCEPTUAL {get;}

		ushort RENDERING_INTENT_RELATIVE_COLORIMETRIC {get;}

		ushort RENDERING_INTENT_SATURATION {get;}

		ushort RENDERING_INTENT_UNKNOWN {get;}
	}
}
