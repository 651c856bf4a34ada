/*
 * Relative arc: the storage is the same as the absolute arc, and only the stored kind differs.
 */
namespace SVGDOM
{
	/// <exclude/>
	internal class CSVGPathSegArcRel : CSVGPathSegArcAbs, ISvgPathSegArcRel, ISvgPathSeg
	{
		/// <exclude/>
		public CSVGPathSegArcRel() : base()
		{
			_pathSegType = SVGPathSegType.PATHSEG_ARC_REL;
		}

	} // CSVGPathSegArcRel
}
