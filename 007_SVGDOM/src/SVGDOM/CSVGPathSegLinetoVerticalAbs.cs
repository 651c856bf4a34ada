/*
 * Vertical line segment that holds only a y coordinate. The relative vertical subclass inherits
 * that single field unchanged.
 */
namespace SVGDOM
{
	/// <exclude/>
	internal class CSVGPathSegLinetoVerticalAbs : CSVGPathSeg, ISvgPathSegLinetoVerticalAbs, ISvgPathSeg
	{
		/// <exclude/>
		public CSVGPathSegLinetoVerticalAbs() : base()
		{
			_pathSegType = SVGPathSegType.PATHSEG_LINETO_VERTICAL_ABS;
		}

		private float _y;
		public float y
		{
			get { return _y; }
			set { _y = value; }
		}

	} // CSVGPathSegLinetoVerticalAbs
} // SVGDOM
