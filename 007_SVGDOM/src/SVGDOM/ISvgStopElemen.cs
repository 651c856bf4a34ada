/*
 * Stop element contract exposing one animated number, offset, along with styling.
 */
namespace SVGDOM
{
	public interface ISvgStopElemen : ISvgElement, ISvgStylable, DOM.IElement, DOM.INode
	{		
		ISvgAnimatedNumber offset {get;}		
	}
}
