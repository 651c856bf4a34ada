using System;

namespace SVGDOM
{
	/// <summary>
	/// Angle type.
	/// </summary>
	public enum SVGAngleType
	{
		/// <summary>
		/// Members take their values by position starting at zero, so inserting or reordering a
		/// member shifts every later value and breaks any code or stored data that holds the
		/// number.
		/// </summary>
		SVG_ANGLETYPE_UNKNOWN,
		SVG_ANGLETYPE_UNSPECIFIED,
		SVG_ANGLETYPE_DEG,
		SVG_ANGLETYPE_RAD,
		SVG_ANGLETYPE_GRAD
	}

	/// <summary>
	/// Color type.
	/// </summary>
	public enum SVGColorType
	{
		/// <summary>
		/// The unknown member is zero, so a field of this type that was never assigned reads as
		/// unknown.
		/// </summary>
		SVG_COLORTYPE_UNKNOWN,
		SVG_COLORTYPE_RGBCOLOR,
		SVG_COLORTYPE_RGBCOLOR_ICCCOLOR,
		SVG_COLORTYPE_CURRENTCOLOR
	}

	/// <summary>
	/// Component type.
	/// </summary>
	public enum SVGComponentTransferType
	{
		SVG_FECOMPONENTTRANSFER_TYPE_UNKNOWN,
		SVG_FECOMPONENTTRANSFER_TYPE_IDENTITY,
		SVG_FECOMPONENTTRANSFER_TYPE_TABLE,
		SVG_FECOMPONENTTRANSFER_TYPE_DISCRETE,
		SVG_FECOMPONENTTRANSFER_TYPE_LINEAR,
		SVG_FECOMPONENTTRANSFER_TYPE_GAMMA
	}

	/// <summary>
	/// Exception type.
	/// </summary>
	public enum SVGExceptionType
	{
		/// <summary>
		/// Unlike the other enumerations here, this one has no unknown member, so its default value
		/// of zero is the wrong-type error.
		/// </summary>
		SVG_WRONG_TYPE_ERR,
		SVG_INVALID_VALUE_ERR,
		SVG_MATRIX_NOT_INVERTABLE
	}

	/// <summary>
	/// FEBlend type.
	/// </summary>
	public enum SVGFEBlendType
	{
		SVG_FEBLEND_MODE_UNKNOWN,
		SVG_FEBLEND_MODE_NORMAL,
		SVG_FEBLEND_MODE_MULTIPLY,
		SVG_FEBLEND_MODE_SCREEN,
		SVG_FEBLEND_MODE_DARKEN,
		SVG_FEBLEND_MODE_LIGHTEN
	}

	/// <summary>
	/// FEColorMatrix type.
	/// </summary>
	public enum SVGFEColorMatrixType
	{
		SVG_FECOLORMATRIX_TYPE_UNKNOWN,
		SVG_FECOLORMATRIX_TYPE_MATRIX,
		SVG_FECOLORMATRIX_TYPE_SATURATE,
		SVG_FECOLORMATRIX_TYPE_HUEROTATE,
		SVG_FECOLORMATRIX_TYPE_LUMINANCETOALPHA
	}

	/// <summary>
	/// FEComposite type.
	/// </summary>
	public enum SVGFECompositeType
	{
		SVG_FECOMPOSITE_OPERATOR_UNKNOWN,
		SVG_FECOMPOSITE_OPERATOR_OVER,
		SVG_FECOMPOSITE_OPERATOR_IN,
		SVG_FECOMPOSITE_OPERATOR_OUT,
		SVG_FECOMPOSITE_OPERATOR_ATOP,
		SVG_FECOMPOSITE_OPERATOR_XOR,
		SVG_FECOMPOSITE_OPERATOR_ARITHMETIC
	}

	/// <summary>
	/// FEConvolve edge mode type.
	/// </summary>
	public enum SVGFEConvolveEdgeModeType
	{
		SVG_EDGEMODE_UNKNOWN,
		SVG_EDGEMODE_DUPLICATE,
		SVG_EDGEMODE_WRAP,
		SVG_EDGEMODE_NONE
	}

	/// <summary>
	/// FEDisplacement channel type.
	/// </summary>
	public enum SVGFEDisplacementChannelType
	{
		SVG_CHANNEL_UNKNOWN,
		SVG_CHANNEL_R,
		SVG_CHANNEL_G,
		SVG_CHANNEL_B,
		SVG_CHANNEL_A
	}

	/// <summary>
	/// FEMorphology type.
	/// </summary>
	public enum SVGFEMorphologyOperatorType
	{
		SVG_MORPHOLOGY_OPERATOR_UNKNOWN,
		SVG_MORPHOLOGY_OPERATOR_ERODE,
		SVG_MORPHOLOGY_OPERATOR_DILATE
	}

	/// <summary>
	/// FETurbulence stitch type.
	/// </summary>
	public enum SVGFETurbulenceStitchType
	{
		SVG_STITCHTYPE_UNKNOWN,
		SVG_STITCHTYPE_STITCH,
		SVG_STITCHTYPE_NOSTITCH
	}

	/// <summary>
	/// FETurbulence type.
	/// </summary>
	public enum SVGFETurbulenceType
	{
		SVG_TURBULENCE_TYPE_UNKNOWN,
		SVG_TURBULENCE_TYPE_FRACTALNOISE,
		SVG_TURBULENCE_TYPE_TURBULENCE
	}

	/// <summary>
	/// Fill rule type.
	/// </summary>
	public enum SVGFillRule
	{
		/// <summary>
		/// No-fill and solid sit beside the two fill rules in this one set, so a value here chooses
		/// between no fill, a solid fill, even-odd and nonzero.
		/// </summary>
		SVG_FILL_RULE_NOFILL,
		SVG_FILL_RULE_SOLID,
		SVG_FILL_RULE_EVENODD,
		SVG_FILL_RULE_NONZERO
	}

	/// <summary>
	/// Length type.
	/// </summary>
	public enum SVGLengthType
	{
		SVG_LENGTHTYPE_UNKNOWN,
		SVG_LENGTHTYPE_NUMBER,
		SVG_LENGTHTYPE_PERCENTAGE,
		SVG_LENGTHTYPE_EMS,
		SVG_LENGTHTYPE_EXS,
		SVG_LENGTHTYPE_PX,
		SVG_LENGTHTYPE_CM,
		SVG_LENGTHTYPE_MM,
		SVG_LENGTHTYPE_IN,
		SVG_LENGTHTYPE_PT,
		SVG_LENGTHTYPE_PC
	}

	/// <summary>
	/// Marker unit type.
	/// </summary>
	public enum SVGMarkerUnitType
	{
		SVG_MARKERUNITS_UNKNOWN,
		SVG_MARKERUNITS_USERSPACEONUSE,
		SVG_MARKERUNITS_STROKEWIDTH
	}

	/// <summary>
	/// Marker orient type.
	/// </summary>
	public enum SVGMarketOrientType
	{
		/// <summary>
		/// The type name is spelled as it stands, and renaming it would break every public
		/// reference to it.
		/// </summary>
		SVG_MARKER_ORIENT_UNKNOWN,
		SVG_MARKER_ORIENT_AUTO,
		SVG_MARKER_ORIENT_ANGLE
	}

	/// <summary>
	/// Meet or slice type.
	/// </summary>
	public enum SVGMeetOrSliceType
	{
		SVG_MEETORSLICE_UNKNOWN,
		SVG_MEETORSLICE_MEET,
		SVG_MEETORSLICE_SLICE 
	}

	/// <summary>
	/// Internal, so it can be renumbered without affecting callers outside this assembly.
	/// </summary>
	internal enum SVGOrientation
	{
		SVG_ORIENTATION_UNKNOWN,
		SVG_ORIENTATION_X,
		SVG_ORIENTATION_Y,
		SVG_ORIENTATION_Z,
	}

	/// <summary>
	/// Paint type.
	/// </summary>
	public enum SVGPaintType
	{
		SVG_PAINTTYPE_UNKNOWN,
		SVG_PAINTTYPE_RGBCOLOR,
		SVG_PAINTTYPE_RGBCOLOR_ICCCOLOR,
		SVG_PAINTTYPE_NONE,
		SVG_PAINTTYPE_CURRENTCOLOR,
		SVG_PAINTTYPE_URI_NONE,
		SVG_PAINTTYPE_URI_CURRENTCOLOR,
		SVG_PAINTTYPE_URI_RGBCOLOR,
		SVG_PAINTTYPE_URI_RGBCOLOR_ICCCOLOR,
		SVG_PAINTTYPE_URI
	}

	/// <summary>
	/// Path segment type.
	/// </summary>
	public enum SVGPathSegType
	{
		PATHSEG_UNKNOWN,
		PATHSEG_CLOSEPATH,
		PATHSEG_MOVETO_ABS,
		PATHSEG_MOVETO_REL,
		PATHSEG_LINETO_ABS,
		PATHSEG_LINETO_REL,
		PATHSEG_CURVETO_CUBIC_ABS,
		PATHSEG_CURVETO_CUBIC_REL,
		PATHSEG_CURVETO_QUADRATIC_ABS,
		PATHSEG_CURVETO_QUADRATIC_REL,
		PATHSEG_ARC_ABS,
		PATHSEG_ARC_REL,
		PATHSEG_LINETO_HORIZONTAL_ABS,
		PATHSEG_LINETO_HORIZONTAL_REL,
		PATHSEG_LINETO_VERTICAL_ABS,
		PATHSEG_LINETO_VERTICAL_REL,
		PATHSEG_CURVETO_CUBIC_SMOOTH_ABS,
		PATHSEG_CURVETO_CUBIC_SMOOTH_REL,
		PATHSEG_CURVETO_QUADRATIC_SMOOTH_ABS, 
		PATHSEG_CURVETO_QUADRATIC_SMOOTH_REL
	}

	/// <summary>
	/// Preserve aspect ratio type.
	/// </summary>
	public enum SVGPreserveAspectRatioType
	{
		SVG_PRESERVEASPECTRATIO_UNKNOWN,
		SVG_PRESERVEASPECTRATIO_NONE,
		SVG_PRESERVEASPECTRATIO_XMINYMIN,
		SVG_PRESERVEASPECTRATIO_XMIDYMIN,
		SVG_PRESERVEASPECTRATIO_XMAXYMIN,
		SVG_PRESERVEASPECTRATIO_XMINYMID,
		SVG_PRESERVEASPECTRATIO_XMIDYMID,
		SVG_PRESERVEASPECTRATIO_XMAXYMID,
		SVG_PRESERVEASPECTRATIO_XMINYMAX,
		SVG_PRESERVEASPECTRATIO_XMIDYMAX,
		SVG_PRESERVEASPECTRATIO_XMAXYMAX
	}

	/// <summary>
	/// Zero is OK, so a default-initialized result reads as success.
	/// </summary>
	internal enum SVGResult
	{
		OK,
		Exception,
		BadSVG
	}

	/// <summary>
	/// Spread method type.
	/// </summary>
	public enum SVGSpeadMethodType
	{
		/// <summary>
		/// The type name is spelled as it stands, and it is public, so renaming it breaks callers.
		/// </summary>
		SVG_SPREADMETHOD_UNKNOWN,
		SVG_SPREADMETHOD_PAD,
		SVG_SPREADMETHOD_REFLECT,
		SVG_SPREADMETHOD_REPEAT
	}

	/// <summary>
	/// Text length adjustment type.
	/// </summary>
	public enum SVGTextLengthAdjustType
	{
		LENGTHADJUST_UNKNOWN,
		LENGTHADJUST_SPACING,
		LENGTHADJUST_SPACINGANDGLYPHS
	}

	/// <summary>
	/// Text path control method.
	/// </summary>
	public enum SVGTextPathMethodType
	{
		TEXTPATH_METHODTYPE_UNKNOWN,
		TEXTPATH_METHODTYPE_ALIGN,
		TEXTPATH_METHODTYPE_STRETCH
	}

	/// <summary>
	/// Text path spacing type.
	/// </summary>
	public enum SVGTextPathSpacingType
	{
		TEXTPATH_SPACINGTYPE_UNKNOWN,
		TEXTPATH_SPACINGTYPE_AUTO,
		TEXTPATH_SPACINGTYPE_EXACT 
	}

	/// <summary>
	/// Transform type.
	/// </summary>
	public enum SVGTransformType
	{
		/// <summary>
		/// Values are positional from zero, so the type reported by a transform depends on this
		/// order staying fixed.
		/// </summary>
		SVG_TRANSFORM_UNKNOWN,
		SVG_TRANSFORM_MATRIX,
		SVG_TRANSFORM_TRANSLATE,
		SVG_TRANSFORM_SCALE,
		SVG_TRANSFORM_ROTATE,
		SVG_TRANSFORM_SKEWX,
		SVG_TRANSFORM_SKEWY
	}

	/// <summary>
	/// Unit types.
	/// </summary>
	public enum SVGUnitTypes
	{
		SVG_UNIT_TYPE_UNKNOWN,
		SVG_UNIT_TYPE_USERSPACEONUSE,
		SVG_UNIT_TYPE_OBJECTBOUNDINGBOX
	}

	/// <summary>
	/// Zoom and pan method.
	/// </summary>
	public enum SVGZoomAndPanType
	{
		/// <summary>
		/// Zero means unknown, so a zoom-and-pan setting that was never assigned is neither disable
		/// nor magnify.
		/// </summary>
		SVG_ZOOMANDPAN_UNKNOWN,
		SVG_ZOOMANDPAN_DISABLE,
		SVG_ZOOMANDPAN_MAGNIFY
	}
}
