/*
 * Derives from the absolute cubic, so a type test for that class also matches this one; only
 * pathSegType tells them apart.
 */
namespace SVGDOM
{
	/// <exclude/>
	internal class CSVGPathSegCurvetoCubicRel : CSVGPathSegCurvetoCubicAbs, ISvgPathSegCurvetoCubicRel, ISvgPathSeg
	{
		/// <exclude/>
		public CSVGPathSegCurvetoCubicRel() : base()
		{
			_pathSegType = SVGPathSegType.PATHSEG_CURVETO_CUBIC_REL;
		}

	} // CSVGPathSegCurvetoCubicRel
} // SVGDOM
