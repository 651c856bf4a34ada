/*
 * Declares an alternate glyph text element with text positioning, mouse events and a URI
 * reference, plus settable format and glyphRef strings.
 */
namespace SVGDOM
{
	public interface ISvgAltGlyphElement : ISvgTextPositioningElement,
					ISvgTextContentElement,
					ISvgElement,
					DOM.IElement,
					DOM.IXmlElement,
					ISvgTests,
					ISvgLangSpace,
					ISvgExternalResourcesRequired,
					ISvgStylable,
					SVGDOM.Extended.MouseEvents,
					ISvgURIReference
	{
		string format {
			get;
			set;
		}
		string glyphRef {
			get;
			set;
		}
	}
}
