/*
 * Relative smooth cubic: the four inherited coordinates are kept as given, and only the stored
 * kind changes.
 */
namespace SVGDOM
{
	/// <exclude/>
	internal class CSVGPathSegCurvetoCubicSmoothRel : CSVGPathSegCurvetoCubicSmoothAbs, ISvgPathSegCurvetoCubicSmoothRel, ISvgPathSeg
	{
		/// <exclude/>
		public CSVGPathSegCurvetoCubicSmoothRel() : base()
		{
			_pathSegType = SVGPathSegType.PATHSEG_CURVETO_CUBIC_SMOOTH_REL;
		}

	} // CSVGPathSegCurvetoCubicSmoothRel
}
