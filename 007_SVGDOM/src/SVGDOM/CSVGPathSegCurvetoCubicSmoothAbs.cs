/*
 * Smooth cubic segment that stores only the end point and the second control point (x2, y2), with
 * no x1 or y1. The relative smooth variant reuses these four fields unchanged.
 */
namespace SVGDOM
{
	/// <exclude/>
	internal class CSVGPathSegCurvetoCubicSmoothAbs : CSVGPathSeg, ISvgPathSegCurvetoCubicSmoothAbs, ISvgPathSeg
	{
		/// <exclude/>
		public CSVGPathSegCurvetoCubicSmoothAbs() : base()
		{
			_pathSegType = SVGPathSegType.PATHSEG_CURVETO_CUBIC_SMOOTH_ABS;
		}

		private float _x;
		public float x
		{
			get { return _x; }
			set { _x = value; }
		}

		private float _x2;
		public float x2
		{
			get { return _x2; }
			set { _x2 = value; }
		}

		private float _y;
		public float y
		{
			get { return _y; }
			set { _y = value; }
		}

		private float _y2;
		public float y2
		{
			get { return _y2; }
			set { _y2 = value; }
		}

	} // CSVGPathSegCurvetoCubicSmoothAbs
}
