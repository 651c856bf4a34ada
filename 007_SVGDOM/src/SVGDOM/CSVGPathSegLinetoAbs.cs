/*
 * Line segment to an end point (x, y). The relative line subclass reuses both fields and changes
 * only the stored kind.
 */
namespace SVGDOM
{
	/// <exclude/>
	internal class CSVGPathSegLinetoAbs : CSVGPathSeg, ISvgPathSegLinetoAbs, ISvgPathSeg
	{
		/// <exclude/>
		public CSVGPathSegLinetoAbs() : base()
		{
			_pathSegType = SVGPathSegType.PATHSEG_LINETO_ABS;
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
	} // CSVGPathSegLinetoAbs
}
