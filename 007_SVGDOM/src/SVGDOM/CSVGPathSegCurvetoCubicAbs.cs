/*
 * Cubic curve segment that stores an end point (x, y) and two control points, (x1, y1) and (x2,
 * y2), as unchecked floats. The relative subclass inherits them and changes only the kind, so
 * nothing here converts between absolute and relative coordinates.
 */
namespace SVGDOM
{
	/// <exclude/>
	internal class CSVGPathSegCurvetoCubicAbs : CSVGPathSeg, ISvgPathSegCurvetoCubicAbs, ISvgPathSeg
	{
		/// <exclude/>
		public CSVGPathSegCurvetoCubicAbs() : base()
		{
			_pathSegType = SVGPathSegType.PATHSEG_CURVETO_CUBIC_ABS;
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


		private float _y1;
		public float y1
		{
			get { return _y1; }
			set { _y1 = value; }
		}


		private float _y2;
		public float y2
		{
			get { return _y2; }
			set { _y2 = value; }
		}

	} // CSVGPathSegCurvetoCubicAbs
}
