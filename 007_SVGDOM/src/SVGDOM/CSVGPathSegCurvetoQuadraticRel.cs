/*
 * Derives from the absolute quadratic, so a type test for that class also matches this one;
 * pathSegType tells them apart.
 */
namespace SVGDOM
{
	/// <exclude/>
	internal class CSVGPathSegCurvetoQuadraticRel : CSVGPathSegCurvetoQuadraticAbs, ISvgPathSegCurvetoQuadraticRel, ISvgPathSeg
	{
		/// <exclude/>
		public CSVGPathSegCurvetoQuadraticRel() : base()
		{
			_pathSegType = SVGPathSegType.PATHSEG_CURVETO_QUADRATIC_REL;
		}

	} // CSVGPathSegCurvetoQuadraticRel
}
