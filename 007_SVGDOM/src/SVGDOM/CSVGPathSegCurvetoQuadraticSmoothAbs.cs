/*
 * Smooth quadratic segment that stores only an end point and has no control point fields. The
 * relative variant inherits both coordinates.
 */
namespace SVGDOM
{
	/// <exclude/>
	internal class CSVGPathSegCurvetoQuadraticSmoothAbs : CSVGPathSeg, ISvgPathSegCurvetoQuadraticSmoothAbs, ISvgPathSeg
	{
		/// <exclude/>
		public CSVGPathSegCurvetoQuadraticSmoothAbs() : base()
		{
			_pathSegType = SVGPathSegType.PATHSEG_CURVETO_QUADRATIC_SMOOTH_ABS;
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

	} // CSVGPathSegCurvetoQuadraticSmoothAbs
}
