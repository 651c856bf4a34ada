/*
 * Move-to segment that holds a target point (x, y). The relative move-to subclass inherits both
 * fields and changes only the stored kind.
 */
namespace SVGDOM
{
	/// <exclude/>
	internal class CSVGPathSegMovetoAbs : CSVGPathSeg, ISvgPathSegMovetoAbs, ISvgPathSeg
	{
		/// <exclude/>
		public CSVGPathSegMovetoAbs() : base()
		{
			_pathSegType = SVGPathSegType.PATHSEG_MOVETO_ABS;
		}

		private float _x;
		public float x
		{
			get { return _x; }
			set { _x = value; }
		}

		private float _y;
		public float y
		{
			get { return _y; }
			set { _y = value; }
		}

	} // CSVGPathSegMovetoAbs
}
