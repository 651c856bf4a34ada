/*
 * Relative line: it stores the same x and y as the absolute line class.
 */
namespace SVGDOM
{
	/// <exclude/>
	internal class CSVGPathSegLinetoRel : CSVGPathSegLinetoAbs, ISvgPathSegLinetoRel, ISvgPathSeg
	{
		/// <exclude/>
		public CSVGPathSegLinetoRel() : base()
		{
			_pathSegType = SVGPathSegType.PATHSEG_LINETO_REL;
		}

	} // CSVGPathSegLinetoRel
}
