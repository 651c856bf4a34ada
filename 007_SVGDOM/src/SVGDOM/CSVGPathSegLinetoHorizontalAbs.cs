/*
 * Horizontal line segment that holds only an x coordinate. The relative horizontal subclass
 * inherits that single field unchanged.
 */
namespace SVGDOM
{
	/// <exclude/>
	internal class CSVGPathSegLinetoHorizontalAbs : CSVGPathSeg, ISvgPathSegLinetoHorizontalAbs, ISvgPathSeg
	{
		/// <exclude/>
		public CSVGPathSegLinetoHorizontalAbs() : base()
		{
			_pathSegType = SVGPathSegType.PATHSEG_LINETO_HORIZONTAL_ABS;
		}

		private float _x;
		public float x
		{
			get { return _x; }
			set { _x = value; }
		}

	} // CSVGPathSegLinetoHorizontalAbs
}
