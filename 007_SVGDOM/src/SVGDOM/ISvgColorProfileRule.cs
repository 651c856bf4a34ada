/*
 * Declares a CSS color profile rule with a name, a source and a rendering intent.
 */
namespace SVGDOM
{
	public interface ISvgColorProfileRule : ISvgCssRule,
						ISvgRenderingIntent
	{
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
		string src
		{
			get;
			set;
		}
	}
}
