/*
 * Declares a color profile element with settable local and name strings and a ushort rendering
 * intent.
 */
namespace SVGDOM
{
	public interface ISvgColorProfileElement : ISvgElement,
						  DOM.IElement,
						  DOM.IXmlElement,
						  ISvgURIReference,
						  ISvgRenderingIntent
	{
		string local
		{
			get;
			set;
		}
		string name
		{
			get;
			set;
		}
		ushort renderingIntent
		{
			get;
			set;
		}
	}
}
