/*
 * Quadratic curve segment that stores an end point and one control point (x1, y1) as plain floats.
 * The relative quadratic subclass inherits them and changes only the stored kind.
 */
namespace SVGDOM
{
	/// <exclude/>
	internal class CSVGPathSegCurvetoQuadraticAbs : CSVGPathSeg, ISvgPathSegCurvetoQuadraticAbs, ISvgPathSeg
	{
		/// <exclude/>
		public CSVGPathSegCurvetoQuadraticAbs() : base()
		{
			_pathSegType = SVGPathSegType.PATHSEG_CURVETO_QUADRATIC_ABS;
		}

		private float _x;
		public float x
		{
			get { return _x; }
			set { _x = value; }
		}

		private float _x1;
		public float x1
		{
			get { return _x1; }
			set { _x1 = value; }
		}

		private float _y;
		public float y
		{
			get { return _y; }
			set { _y = value; }
		}

		private float _y1;
		public float y1
		{
			get { return _y1; }
			set { _y1 = value; }
		}

	} // CSVGPathSegCurvetoQuadraticAbs
}
