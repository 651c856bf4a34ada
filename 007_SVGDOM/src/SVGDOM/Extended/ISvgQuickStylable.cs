/*
 * Exposes an element's style both generically and as typed values: HasProperty and GetProperty
 * take a cssPropertyType bit to ask about one CSS property, while the getters return values
 * already mapped to System.Drawing colors, font styles and string alignment, or to the internal
 * visibility, line cap and line join enums.
 */
using SVGVIEW;
using SVGDOM.Internal;

namespace SVGDOM.Extended
{
	/// <summary>
	/// Summary description for ISvgQuickStylable.
	/// </summary>
	internal interface ISvgQuickStylable
	{
		#region Methods
		/// <summary>
		/// Returns object, so the caller must cast the result to whatever type the requested
		/// property carries.
		/// </summary>
		object GetProperty(cssPropertyType cssType);
		bool HasProperty(cssPropertyType cssType);
		#endregion

		#region Properties
		System.Drawing.Color CurrentColor{get;}
		string Cursor{get;}
		objectVisibilityType Display{get;}
		System.Drawing.Color Fill{get;}
		float FillOpacity{get;}
		bool FillUsesCurrentColor{get;}
		string FontFamily{get;}
		float FontSize{get;}
		System.Drawing.FontStyle FontStyle{get;}
		System.Drawing.FontStyle FontWeight{get;}
		string GlyphOrientationVertical{get;}
		float Opacity{get;}
		string SpecialBrushID{get;}
		string SpecialPenID{get;}
		System.Drawing.Color StopColor{get;}
		float StopOpacity{get;}
		bool StopUsesCurrentColor{get;}
		System.Drawing.Color Stroke{get;}
		float[] StrokeDashArray{get;}
		float StrokeDashOffset{get;}
		strokeLineCapType StrokeLineCapType{get;}
		strokeLineJoinType StrokeLineJoinType{get;}
		float StrokeMiterLimit{get;}
		float StrokeOpacity{get;}
		bool StrokeUsesCurrentColor{get;}
		float StrokeWidth{get;}
		System.Drawing.StringAlignment TextAnchor{get;}
		System.Drawing.FontStyle TextDecoration{get;}
		bool UseSpecialBrush{get;}
		bool UseSpecialPen{get;}
		objectVisibilityType Visibility{get;}
		#endregion
	}
}
