/*
 * Relative move-to: it uses the same x and y storage as the absolute move-to.
 */
namespace SVGDOM
{
	/// <exclude/>
	internal class CSVGPathSegMovetoRel : CSVGPathSegMovetoAbs, ISvgPathSegMovetoRel, ISvgPathSeg
	{
		/// <exclude/>
		public CSVGPathSegMovetoRel() : base()
		{
			_pathSegType = SVGPathSegType.PATHSEG_MOVETO_REL;
		}

	} // CSVGPathSegMovetoRel
} // SVGDOM
