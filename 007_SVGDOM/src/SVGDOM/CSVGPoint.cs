/*
 * Mutable point of two floats, (0, 0) by default, that can be mapped through an SVG matrix.
 */
using Drw = System.Drawing;
using Mtx = System.Drawing.Drawing2D;

namespace SVGDOM
{
	internal class CSVGPoint : ISvgPoint
	{
		private float _x;
		private float _y;
		public CSVGPoint()
		{
			_x = 0.0F;
			_y = 0.0F;
		}
		
		public CSVGPoint(float x, float y)
		{
			_x = x;
			_y = y;
		}
		/// <summary>
		/// Maps a copy of the point through x' = a·x + c·y + e and y' = b·x + d·y + f, then returns
		/// a new point and leaves this one unchanged. With a=d=1 and e=5, (1, 2) becomes (6, 2).
		/// </summary>
		public ISvgPoint matrixTransform(ISvgMatrix matrix)
		{
			Mtx.Matrix trans = new Mtx.Matrix(matrix.a, matrix.b, matrix.c, matrix.d, matrix.e, matrix.f);
			Drw.PointF[] srcPoints = new Drw.PointF[1];
			srcPoints[0].X = _x;
			srcPoints[0].Y = _y;
			trans.TransformPoints(srcPoints);
			return new CSVGPoint(srcPoints[0].X, srcPoints[0].Y);
		}

		public float x
		{
			get { return _x; }
			set { _x = value; }
		}

		public float y
		{
			get { return _y; }
			set { _y = value; }
		}
	}
}
