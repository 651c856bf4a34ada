/*
 * Close-path segment with no coordinates; its letter always reads back as upper-case 'Z'.
 */
namespace SVGDOM
{
	/// <exclude/>
	internal class CSVGPathSegClosePath : CSVGPathSeg, ISvgPathSegClosePath, ISvgPathSeg
	{
		/// <exclude/>
		public CSVGPathSegClosePath() : base()
		{
			_pathSegType = SVGPathSegType.PATHSEG_CLOSEPATH;
		}

	} // CSVGPathSegClosePath
}
