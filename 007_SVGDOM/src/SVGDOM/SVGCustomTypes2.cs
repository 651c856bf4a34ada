/*
 * Declares internal enums for animation settings, CSS property identifiers, visibility and stroke
 * styles. cssPropertyType gives each property its own bit in a 64-bit value, so several properties
 * can be combined into one mask. The other enums count up from zero, which makes their first
 * member the value of any field that has not been assigned.
 */
namespace SVGDOM
{
	/// <summary>
	/// LINEAR is zero, so a field of this type holds it until something sets another mode.
	/// </summary>
	internal enum animateCalcMode
	{
		ANIMATE_MOTION_CALCMODE_LINEAR,
		ANIMATE_MOTION_CALCMODE_DISCRETE,
		ANIMATE_MOTION_CALCMODE_PACED,
		ANIMATE_MOTION_CALCMODE_SPLINE
	}

	internal enum animateMotionRotationType
	{
		ANIMATE_MOTION_ROTATION_NONE,
		ANIMATE_MOTION_ROTATION_AUTO,
		ANIMATE_MOTION_ROTATION_AUTOREVERSE,
		ANIMATE_MOTION_ROTATION_ANGLE
	}

	internal enum animateMotionType
	{
		ANIMATE_MOTION_FROM_TO,
		ANIMATE_MOTION_VALUES,
		ANIMATE_MOTION_PATH
	}

	/// <summary>
	/// Each member except UNSPECIFIED is a single distinct bit, so members combine with | without
	/// overlap. For example, FILL | FILL_OPACITY is 0x8000 | 0x10000 = 0x18000, and ANDing that
	/// with FILL gives a nonzero result. The ulong base is required because IMAGE_RENDERING (bit
	/// 31) and every member above it do not fit in an int.
	/// </summary>
	internal enum cssPropertyType : ulong
	{
		CSS_PROPERTY_ALIGNMENT_BASELINE				=0x00000001,
		CSS_PROPERTY_BASELINE_SHIFT					=0x00000002,
		CSS_PROPERTY_CLIP							=0x00000004,
		CSS_PROPERTY_CLIP_PATH						=0x00000008,
		CSS_PROPERTY_CLIP_RULE						=0x00000010,
		CSS_PROPERTY_COLOR							=0x00000020,
		CSS_PROPERTY_COLOR_INTERPOLATION			=0x00000040,
		CSS_PROPERTY_COLOR_INTERPOLATION_FILTERS	=0x00000080,
		CSS_PROPERTY_COLOR_PROFILE					=0x00000100,
		CSS_PROPERTY_COLOR_RENDERING				=0x00000200,
		CSS_PROPERTY_CURSOR							=0x00000400,
		CSS_PROPERTY_DIRECTION						=0x00000800,
		CSS_PROPERTY_DISPLAY						=0x00001000,
		CSS_PROPERTY_DOMINANT_BASELINE				=0x00002000,
		CSS_PROPERTY_ENABLE_BACKGROUND				=0x00004000,
		CSS_PROPERTY_FILL							=0x00008000,
		CSS_PROPERTY_FILL_OPACITY					=0x00010000,
		CSS_PROPERTY_FILL_RULE						=0x00020000,
		CSS_PROPERTY_FILTER							=0x00040000,
		CSS_PROPERTY_FLOOD_COLOR					=0x00080000,
		CSS_PROPERTY_FLOOD_OPACITY					=0x00100000,
		CSS_PROPERTY_FONT							=0x00200000,
		CSS_PROPERTY_FONT_FAMILY					=0x00400000,
		CSS_PROPERTY_FONT_SIZE						=0x00800000,
		CSS_PROPERTY_FONT_SIZE_ADJUST				=0x01000000,
		CSS_PROPERTY_FONT_STRETCH					=0x02000000,
		CSS_PROPERTY_FONT_STYLE						=0x04000000,
		CSS_PROPERTY_FONT_VARIANT					=0x08000000,
		CSS_PROPERTY_FONT_WEIGHT					=0x10000000,
		CSS_PROPERTY_GLYPH_ORIENTATION_HORIZONTAL	=0X20000000,
		CSS_PROPERTY_GLYPH_ORIENTATION_VERTICAL		=0X40000000,
		CSS_PROPERTY_IMAGE_RENDERING				=0x80000000,
		CSS_PROPERTY_KERNING						=0x100000000,
		CSS_PROPERTY_LETTER_SPACING					=0x200000000,
		CSS_PROPERTY_LIGHTING_COLOR					=0x400000000,
		CSS_PROPERTY_MARKER							=0x800000000,
		/// <summary>
		/// MASK, MID and START are listed out of bit order: after MARKER at bit 35 come END at 36,
		/// MID at 37, START at 38 and MASK at 39, then OPACITY at bit 40.
		/// </summary>
		CSS_PROPERTY_MASK							=0x8000000000,
		CSS_PROPERTY_MID							=0x2000000000,
		CSS_PROPERTY_OPACITY						=0x10000000000,
		CSS_PROPERTY_OVERFLOW						=0x20000000000,
		CSS_PROPERTY_POINTER_EVENTS					=0x40000000000,
		CSS_PROPERTY_SHAPE_RENDERING				=0x80000000000,
		CSS_PROPERTY_START							=0x4000000000,
		CSS_PROPERTY_STOP_COLOR						=0x100000000000,
		CSS_PROPERTY_STOP_OPACITY					=0x200000000000,
		CSS_PROPERTY_STROKE							=0x400000000000,
		CSS_PROPERTY_STROKE_DASHARRAY				=0x800000000000,
		CSS_PROPERTY_STROKE_DASHOFFSET				=0x1000000000000,
		CSS_PROPERTY_STROKE_LINECAP					=0x2000000000000,
		CSS_PROPERTY_STROKE_LINEJOIN				=0x4000000000000,
		CSS_PROPERTY_STROKE_MITERLIMIT				=0x8000000000000,
		CSS_PROPERTY_STROKE_OPACITY					=0x10000000000000,
		CSS_PROPERTY_STROKE_WIDTH					=0x20000000000000,
		CSS_PROPERTY_TEXT_ANCHOR					=0x40000000000000,
		CSS_PROPERTY_TEXT_DECORATION				=0x80000000000000,
		CSS_PROPERTY_TEXT_RENDERING					=0x100000000000000,
		CSS_PROPERTY_UNICODE_BIDI					=0x200000000000000,
		CSS_PROPERTY_VISIBILITY						=0x400000000000000,
		CSS_PROPERTY_WORD_SPACING					=0x800000000000000,
		CSS_PROPERTY_WRITING_MODE					=0x1000000000000000,
		/// <summary>
		/// Zero sets no bit, so ANDing any mask with it gives zero. It can only be detected by
		/// equality, never with a bit test.
		/// </summary>
		CSS_PROPERTY_UNSPECIFIED					=0x0000000000000000,
		CSS_PROPERTY_END							=0x0000001000000000
	}

	internal enum objectVisibilityType
	{
		/// <summary>
		/// The UNSPECIFIED members here and in the stroke enums are zero, so a field of these types
		/// reads as unspecified until assigned.
		/// </summary>
		VISIBILITY_UNSPECIFIED,
		VISIBILITY_VISIBLE,
		VISIBILITY_HIDDEN,
		VISIBILITY_COLLAPSE,
		VISIBILITY_INHERIT
	}

	internal enum strokeLineCapType
	{
		STROKE_LINECAP_UNSPECIFIED,
		STROKE_LINECAP_NONE,
		STROKE_LINECAP_BUTT,
		STROKE_LINECAP_ROUND,
		STROKE_LINECAP_SQUARE
	}

	internal enum strokeLineJoinType
	{
		STROKE_LINEJOIN_UNSPECIFIED,
		STROKE_LINEJOIN_NONE,
		STROKE_LINEJOIN_MITER,
		STROKE_LINEJOIN_ROUND,
		STROKE_LINEJOIN_BEVEL
	}
}
