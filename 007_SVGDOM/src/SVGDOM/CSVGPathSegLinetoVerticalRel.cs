/*
 * Relative vertical line: it keeps one inherited y value, and its kind is replaced after the base
 * constructor runs.
 */
namespace SVGDOM
{
	/// <exclude/>
	internal class CSVGPathSegLinetoVerticalRel : CSVGPathSegLinetoVerticalAbs, ISvgPathSegLinetoVerticalRel, ISvgPathSeg
	{
		/// <exclude/>
		public CSVGPathSegLinetoVerticalRel() : base()
		{
			_pathSegType = SVGPathSegType.PATHSEG_LINETO_VERTICAL_REL;
		}
	} // CSVGPathSegLinetoVerticalRel
}
