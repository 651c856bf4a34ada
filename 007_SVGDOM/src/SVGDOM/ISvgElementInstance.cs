/*
 * Declares a node in an instance tree that pairs a corresponding element with a corresponding use
 * element. It offers parent, child and sibling navigation among instances, plus event targeting
 * and mouse events.
 */
using DOM;
using SVGDOM.Extended;

namespace SVGDOM
{
	/// <summary>
	/// SVGElementInstance
	/// </summary>
	public interface ISvgElementInstance:IEventTarget,MouseEvents
	{
		ISvgElementInstanceList childNodes
		{
			get;
		}

		ISvgElement correspondingElement
		{
			get;
		}

		ISvgUseElement correspondingUseElement
		{
			get;
		}

		ISvgElementInstance firstChild
		{
			get;
		}

		ISvgElementInstance lastChild
		{
			get;
		}

		ISvgElementInstance nextSibling
		{
			get;
		}

		ISvgElementInstance parentNode
		{
			get;
		}

		ISvgElementInstance previousSibling
		{
			get;
		}
	}
}
