/*
 * Relative smooth quadratic: it inherits the end point fields and overwrites the kind set by the
 * absolute constructor.
 */
namespace SVGDOM
{
	/// <exclude/>
	internal class CSVGPathSegCurvetoQuadraticSmoothRel : CSVGPathSegCurvetoQuadraticSmoothAbs, ISvgPathSegCurvetoQuadraticSmoothRel, ISvgPathSeg
	{
		/// <exclude/>
		public CSVGPathSegCurvetoQuadraticSmoothRel() : base()
		{
			_pathSegType = SVGPathSegType.PATHSEG_CURVETO_QUADRATIC_SMOOTH_REL;
		}
	} // CSVGPathSegCurvetoQuadraticSmoothRel
}
