/*
 * Relative horizontal line: it keeps one inherited x value, and its kind is replaced after the
 * base constructor runs.
 */
namespace SVGDOM
{
	/// <exclude/>
	internal class CSVGPathSegLinetoHorizontalRel : CSVGPathSegLinetoHorizontalAbs, ISvgPathSegLinetoHorizontalRel, ISvgPathSeg
	{
		/// <exclude/>
		public CSVGPathSegLinetoHorizontalRel() : base()
		{
			_pathSegType = SVGPathSegType.PATHSEG_LINETO_HORIZONTAL_REL;
		}

	} // CSVGPathSegLinetoHorizontalRel
}
