/*
 * Glyph reference contract that uses plain read-write floats and strings, not animated wrappers,
 * for dx, dy, x, y, format and glyphRef.
 */
namespace SVGDOM
{
	public interface ISvgGlyphRefElement : ISvgElement, ISvgURIReference, ISvgStylable, DOM.IElement, DOM.INode
	{		
		float dx 
		{
			set;
			get;
		}
		float dy 
		{
			set;
			get;
		}
		string format
		{
			set;
			get;
		}
		string glyphRef
		{
			set;
			get;
		}
		float x
		{
			set;
			get;
		}
		float y {get;
			set;
		}
	}
}
