/*
 * Declares SVGLoad and SVGUnLoad events, each with its own handler type.
 */
namespace SVGDOM
{
	/// <summary>
	/// SVGEvents
	/// </summary>
	public interface ISvgEvents
	{
		event SVGLoadEventHandler SVGLoad;
		event SVGUnLoadEventHandler SVGUnLoad;
	}
}
