/*
 * Path element contract that takes its path data through ISvgAnimatedPathData and adds one factory
 * method for each segment kind, each returning that segment's interface. It also declares length
 * queries along the path: the total length, the point at a distance and the segment index at a
 * distance. An animated pathLength number sits beside these queries.
 */
namespace SVGDOM
{ 
	public interface ISvgPathElement : ISvgElement, ISvgTests, ISvgLangSpace, ISvgExternalResourcesRequired, ISvgStylable, ISvgTransformable, ISvgLocatable, ISvgAnimatedPathData, DOM.IElement, DOM.INode, Extended.MouseEvents
	{
		/// <summary>
		/// Both arc factories take x and y first, then r1, r2, angle, largeArcFlag and sweepFlag,
		/// the same values that ISvgPathSegArcAbs exposes as properties.
		/// </summary>
		ISvgPathSegArcAbs createSVGPathSegArcAbs(float x, float y, float r1, float r2, float angle, bool largeArcFlag, bool sweepFlag);
		ISvgPathSegArcRel createSVGPathSegArcRel(float x, float y, float r1, float r2, float angle, bool largeArcFlag, bool sweepFlag);
		/// <summary>
		/// This is the only factory with no parameters.
		/// </summary>
		ISvgPathSegClosePath createSVGPathSegClosePath();
		/// <summary>
		/// Cubic factories take x and y before the x1, y1, x2 and y2 coordinates; the smooth cubic
		/// forms omit x1 and y1, the quadratic forms omit x2 and y2, and the smooth quadratic forms
		/// keep only x and y.
		/// </summary>
		ISvgPathSegCurvetoCubicAbs createSVGPathSegCurvetoCubicAbs(float x, float y, float x1, float y1, float x2, float y2);
		ISvgPathSegCurvetoCubicRel createSVGPathSegCurvetoCubicRel(float x, float y, float x1, float y1, float x2, float y2);
		ISvgPathSegCurvetoCubicSmoothAbs createSVGPathSegCurvetoCubicSmoothAbs(float x, float y, float x2, float y2);
		ISvgPathSegCurvetoCubicSmoothRel createSVGPathSegCurvetoCubicSmoothRel(float x, float y, float x2, float y2);
		ISvgPathSegCurvetoQuadraticAbs createSVGPathSegCurvetoQuadraticAbs(float x, float y, float x1, float y1);
		ISvgPathSegCurvetoQuadraticRel createSVGPathSegCurvetoQuadraticRel(float x, float y, float x1, float y1);
		ISvgPathSegCurvetoQuadraticSmoothAbs createSVGPathSegCurvetoQuadraticSmoothAbs(float x, float y);
		ISvgPathSegCurvetoQuadraticSmoothRel createSVGPathSegCurvetoQuadraticSmoothRel(float x, float y);
		ISvgPathSegLinetoAbs createSVGPathSegLinetoAbs(float x, float y);
		/// <summary>
		/// The horizontal factories take only x, and the vertical ones only y.
		/// </summary>
		ISvgPathSegLinetoHorizontalAbs createSVGPathSegLinetoHorizontalAbs(float x);
		ISvgPathSegLinetoHorizontalRel createSVGPathSegLinetoHorizontalRel(float x);
		ISvgPathSegLinetoRel createSVGPathSegLinetoRel(float x, float y);
		ISvgPathSegLinetoVerticalAbs createSVGPathSegLinetoVerticalAbs(float y);
		ISvgPathSegLinetoVerticalRel createSVGPathSegLinetoVerticalRel(float y);
		ISvgPathSegMovetoAbs createSVGPathSegMovetoAbs(float x, float y);
		ISvgPathSegMovetoRel createSVGPathSegMovetoRel(float x, float y);
		
		/// <summary>
		/// Returns the segment index as a ulong, the same index type that ISvgPathSegList.getItem
		/// accepts.
		/// </summary>
		ulong getPathSegAtLength(float distance);

		/// <summary>
		/// Takes the same kind of distance as getPathSegAtLength and returns an ISvgPoint, which
		/// matrixTransform can then map.
		/// </summary>
		ISvgPoint getPointAtLength(float distance);

		float getTotalLength();

		ISvgAnimatedNumber pathLength {get;}
	}
}
