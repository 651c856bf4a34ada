/*
 * Arc segment with two radii, a rotation angle, two flags and an end point, each kept as a plain
 * field with no checks. The relative arc subclass reuses every one of them.
 */
namespace SVGDOM
{
	internal class CSVGPathSegArcAbs : CSVGPathSeg, ISvgPathSegArcAbs, ISvgPathSeg
	{
		/// <summary>
		/// CSVGPathSegArcAbs の新しいインスタンスを初期化します。
		/// </summary>
		public CSVGPathSegArcAbs()
		{
			// CSVGPathSegArcRel runs this constructor first and then replaces the kind.
			_pathSegType = SVGPathSegType.PATHSEG_ARC_ABS;
		}

		private float _angle;
		public float angle
		{
			get { return _angle; }
			set { _angle = value; }
		}


		private bool _largeArcFlag;
		public bool largeArcFlag
		{
			get { return _largeArcFlag; }
			set { _largeArcFlag = value; }
		}


		private float _r1;
		public float r1
		{
			get { return _r1; }
			set { _r1 = value; }
		}

		private float _r2;
		public float r2
		{
			get { return _r2; }
			set { _r2 = value; }
		}

		private bool _sweepFlag;
		public bool sweepFlag
		{
			get { return _sweepFlag; }
			set { _sweepFlag = value; }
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

	}
}
