/*
 * Sets an image's alpha channel to a gradient in one of two ways. For Linear gradients, Run fills
 * in default points and blend if they are missing. SetAlphaValue then locks the bitmap, calls
 * GetPath, and for each pixel computes an alpha from the blend factors and merges it with the
 * existing alpha according to MergeType. For Radial, Ellipse and Rectangle gradients, Run instead
 * paints a PathGradientBrush, from StartColor at the edge to EndColor at the centre, onto a mask
 * bitmap and passes that mask with DestinationRectangle to SetAlphaFromMaskCommand. Points, Blend
 * and the built path live in fields shared by these steps, and defaults Run writes into Points and
 * Blend stay for later runs.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;

namespace Jalterel.Drawing.Imaging.Effects
{
	/// <summary>
	/// Only Linear is handled by Run through per-pixel arithmetic; the other three values are drawn
	/// into a mask bitmap.
	/// </summary>
	public enum AlphaGradientType {
		Linear,Radial,Ellipse,Rectangle
	}
/// <summary>
/// 设置图象背景Alpha值为渐变
/// </summary>
	public class SetAlphaGradientCommand : ImageCommand
	{
		private Rectangle _destinationRectangle;
		private AlphaMergeType _mergeType;
		private AlphaGradientType _gradientType;
		private Point[] _points;
		/// <summary>
		/// Only Factors[0] (start) and Factors[1] (end) are read by the per-pixel methods, so a
		/// blend with more entries has its extra factors ignored there.
		/// </summary>
		private Blend _blend;
		private Color _startColor;
		private Color _endColor;
		/// <summary>
		/// Rebuilt by each Run for the shape types and again by GetPath; GetAlphaRectangleValue
		/// reads its bounds, so it must be built before any per-pixel call.
		/// </summary>
		private GraphicsPath _path;
		/// <summary>
		/// Set by GetPath from points 0 and 1 through GetAngle.
		/// </summary>
		private double _angle;
		/// <summary>
		/// 目标图象区域
		/// </summary>
		public Rectangle DestinationRectangle {
			get {
				return _destinationRectangle;
			}
			set {
				_destinationRectangle = value;
			}
		}
		/// <summary>
		/// 设置图象Alpha值的方法
		/// </summary>
		public AlphaMergeType MergeType {
			get {
				return _mergeType;
			}
			set {
				_mergeType = value;
			}
		}
		/// <summary>
		/// 渐变方式
		/// </summary>
		public AlphaGradientType GradientType {
			get {
				return _gradientType;
			}
			set {
				_gradientType = value;
			}
		}
		/// <summary>
		/// 渐变作用点（矩形和椭圆形时有三个参数，0点表示中心点，1点和2点分别表示右下角相对于中心的位置）
		/// </summary>
		public Point[] Points {
			get {
				return _points;
			}
			set {
				_points = value;
			}
		}
		/// <summary>
		/// 起始Alpha
		/// </summary>
		public Color StartColor {
			get {
				return _startColor;
			}
			set {
				_startColor = value;
			}
		}
		/// <summary>
		/// 终点Alpha
		/// </summary>
		public Color EndColor {
			get {
				return _endColor;
			}
			set {
				_endColor = value;
			}
		}
		/// <summary>
		/// 渐变Alpha
		/// </summary>
		public Blend Blend {
			get {
				return _blend;
			}
			set {
				_blend = value;
			}
		}
		/// <summary>
		/// 默认为从全黑到全白的线性渐变
		/// </summary>
		public SetAlphaGradientCommand ()
		{
			_mergeType = AlphaMergeType.Replace;
			_gradientType = AlphaGradientType.Linear;
			_startColor = Color.Black;
			_endColor = Color.White;
			// Points stay null here; Run supplies full-width defaults only for Linear, so the
			// shape types need points set before Run.
			_points = null;
		}
		/// <summary>
		/// 默认为从全黑到全白的渐变
		/// </summary>
		public SetAlphaGradientCommand (AlphaGradientType gradientType, Point[] points)
		{
			_mergeType = AlphaMergeType.Replace;
			_gradientType = gradientType;
			_startColor = Color.Black;
			_endColor = Color.White;
			_points = points;
		}
		public SetAlphaGradientCommand (AlphaGradientType gradientType, Point[] points, Blend blend)
		{
			_mergeType = AlphaMergeType.Replace;
			_gradientType = gradientType;
			_startColor = Color.Black;
			_endColor = Color.White;
			_points = points;
			// The blend is applied to the path brush for shape gradients and is read as Factors[0]
			// and Factors[1] for the linear one.
			_blend = blend;
		}
		public override void Run (Image image)
		{
			int x, y;
			//渐变范围
			Rectangle gradientArea;
			//渐变刷
			Brush brush;
			//背景颜色
			Color backColor;

			// Colour of mask pixels outside the gradient area; with a blend it mixes EndColor and
			// StartColor by the first factor, e.g. factor 0.25 with black start and white end
			// gives grey 63.
			if (_blend == null)	{
				backColor = _startColor;
			}
			else {
				backColor = GetBlendColor (_blend.Factors [0], _endColor, _startColor);
			}

			switch (_gradientType) {
				case AlphaGradientType.Linear:
					if (_points == null) {
						// Built with no points: the gradient runs across the whole image, left to right.
						_points = new Point[] { new Point (0, 0), new Point (image.Width - 1, 0) };
					}
					// The default blend runs from factor 0 to 1. Because it is stored in _blend,
					// later runs with another gradient type also get it.
					if (_blend == null)	{
						_blend = new Blend (2);
						_blend.Positions [0] = 0;
						_blend.Positions [1] = 1;
						_blend.Factors [0] = 0;
						_blend.Factors [1] = 1;
					}
					// Linear writes alpha directly into the bitmap and returns, skipping the mask
					// path below.
					this.SetAlphaValue ((Bitmap) image);
					return;
				case AlphaGradientType.Radial: { //需要点数：圆心点
					// The radius is the truncated distance from point 0 to point 1, e.g. centre
					// (50,50) and (53,54) give r = 5 and a 10x10 circle box at (45,45).
					int w, r = (int) Math.Sqrt (Math.Pow (Math.Abs (_points [1].X - _points [0].X), 2) + Math.Pow (Math.Abs (_points [1].Y - _points [0].Y), 2));
					// A zero radius would give an empty ellipse, so the image is left unchanged.
					if (r == 0) {
						return;
					}
					x = _points [0].X - r;
					y = _points [0].Y - r;
					w = r * 2;
					gradientArea = new Rectangle (x, y, w, w);
					_path = new GraphicsPath ();
					_path.AddEllipse (gradientArea);
					brush = new PathGradientBrush (_path) {
						CenterColor = _endColor,
						CenterPoint = _points [0],
						SurroundColors = new Color[] { _startColor }
					};
					if (_blend != null)	{
						(brush as PathGradientBrush).Blend = _blend;
					}
				}
				break;
				case AlphaGradientType.Ellipse: { //需要点数：圆心点，长半轴、短半轴对应的点
					// r1 (from point 1) is the horizontal half-axis and r2 (from point 2) the
					// vertical one, each taken as a full distance whatever its direction.
					int w, h, r1 = (int) Math.Sqrt (Math.Pow (Math.Abs (_points [1].X - _points [0].X), 2) + Math.Pow (Math.Abs (_points [1].Y - _points [0].Y), 2));
					int r2 = (int) Math.Sqrt (Math.Pow (Math.Abs (_points [2].X - _points [0].X), 2) + Math.Pow (Math.Abs (_points [2].Y - _points [0].Y), 2));
					if (r1 == 0 || r2 == 0) {
						return;
					}
					x = _points [0].X - r1;
					y = _points [0].Y - r2;
					w = r1 * 2;
					h = r2 * 2;
					gradientArea = new Rectangle (x, y, w, h);
					_path = new GraphicsPath ();
					_path.AddEllipse (gradientArea);
					brush = new PathGradientBrush (_path) {
						CenterColor = _endColor,
						CenterPoint = _points [0],
						SurroundColors = new Color[] { _startColor }
					};
					if (_blend != null)	{
						   (brush as PathGradientBrush).Blend = _blend;
					}
				}
				break;
				case AlphaGradientType.Rectangle: { //需要点数：圆心点，左上点和右上点对应的点
					// The same half-sizes as the ellipse case set the rectangle's half-width and
					// half-height around point 0.
					int w, h, r1 = (int) Math.Sqrt (Math.Pow (Math.Abs (_points [1].X - _points [0].X), 2) + Math.Pow (Math.Abs (_points [1].Y - _points [0].Y), 2));
					int r2 = (int) Math.Sqrt (Math.Pow (Math.Abs (_points [2].X - _points [0].X), 2) + Math.Pow (Math.Abs (_points [2].Y - _points [0].Y), 2));
					if (r1 == 0 || r2 == 0) {
						return;
					}
					x = _points [0].X - r1;
					y = _points [0].Y - r2;
					w = r1 * 2;
					h = r2 * 2;
					gradientArea = new Rectangle (x, y, w, h);
					_path = new GraphicsPath ();
					_path.AddRectangle (gradientArea);
					brush = new PathGradientBrush (_path) {
						CenterColor = _endColor,
						CenterPoint = _points [0],
						SurroundColors = new Color[] { _startColor }
					};
					if (_blend != null)	{
						(brush as PathGradientBrush).Blend = _blend;
					}
				}
				break;
				default:
					// Reached only for values outside the declared enum members.
					throw new Exception ();
			}

			// The mask has the image's size: background colour everywhere, with the brush filled
			// only over the gradient area, antialiased at its edge.
			Bitmap mask = new Bitmap (image.Width, image.Height);
			Graphics g = Graphics.FromImage (mask);
			g.SmoothingMode = SmoothingMode.AntiAlias;
			g.Clear (backColor);
			g.FillRectangle (brush, gradientArea);
			g.Dispose ();

			// The mask is disposed only after the mask command has run on the image.
			SetAlphaFromMaskCommand maskCommand = new SetAlphaFromMaskCommand (mask);
			maskCommand.DestinationRectangle = this.DestinationRectangle;
			maskCommand.Run (image);

			mask.Dispose ();
		}
		/// <summary>
		/// Linear mix weighted toward c1 by factor: factor 1 gives c1, factor 0 gives c2, and each
		/// channel is truncated to an integer. The result is opaque.
		/// </summary>
		private Color GetBlendColor (float factor, Color c1, Color c2)
		{
			int r = (int) (c1.R * factor + c2.R * (1.0f - factor));
			int g = (int) (c1.G * factor + c2.G * (1.0f - factor));
			int b = (int) (c1.B * factor + c2.B * (1.0f - factor));
			return Color.FromArgb (r, g, b);
		}
		private void SetAlphaValue (Bitmap image)
		{
			// The bitmap is locked as 32bpp ARGB, so each pixel is 4 bytes in B, G, R, A order and
			// byte 3 is alpha.
			BitmapData bd = image.LockBits (new Rectangle (0, 0, image.Width, image.Height), ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb);
			int width = image.Width;
			int height = image.Height;
			int stride = bd.Stride;
			IntPtr scan0 = bd.Scan0;
			unsafe {
				byte* p = (byte*) (void*) scan0;
				// The path must exist before the loop, because the rectangle calculation reads its
				// bounds for every pixel.
				GetPath ();
				for (int y = 0; y < height; y++) {
					for (int x = 0; x < width; x++) {
						//获得与具体区域有关的Alpha值
						byte alphaValue = this.GetAlphaValue (new Point (x, y));
						// Rows are addressed by stride, which can exceed width*4, so padding bytes
						// at row ends are never touched.
						p [y * stride + x * 4 + 3] = this.GetAlphaPixel (p [y * stride + x * 4 + 3], alphaValue);
					}
				}
			}
			image.UnlockBits (bd);
		}
		private void GetPath ()
		{
			int x, y;
			int w, h, r1, r2;
			Rectangle area;
			// This reads _points[1] for every gradient type, so at least two points are required.
			_angle = this.GetAngle (_points [0], _points [1]);

			_path = new GraphicsPath ();
			switch (_gradientType) {
				case AlphaGradientType.Linear:
					_path.AddLine (_points [0], _points [1]);
					break;
				case AlphaGradientType.Radial:
					r1 = (int) Math.Sqrt (Math.Pow (Math.Abs (_points [1].X - _points [0].X), 2) + Math.Pow (Math.Abs (_points [1].Y - _points [0].Y), 2));
					x = _points [0].X - r1;
					y = _points [0].Y - r1;
					w = r1 * 2;
					h = r1 * 2;
					area = new Rectangle (x, y, w, h);

					_path.AddEllipse (area);
					break;
				case AlphaGradientType.Ellipse:
					r1 = (int) Math.Sqrt (Math.Pow (Math.Abs (_points [1].X - _points [0].X), 2) + Math.Pow (Math.Abs (_points [1].Y - _points [0].Y), 2));
					r2 = (int) Math.Sqrt (Math.Pow (Math.Abs (_points [2].X - _points [0].X), 2) + Math.Pow (Math.Abs (_points [2].Y - _points [0].Y), 2));
					x = _points [0].X - r1;
					y = _points [0].Y - r2;
					w = r1 * 2;
					h = r2 * 2;
					area = new Rectangle (x, y, w, h);

					_path.AddEllipse (area);
					break;
				case AlphaGradientType.Rectangle:
					r1 = (int) Math.Sqrt (Math.Pow (Math.Abs (_points [1].X - _points [0].X), 2) + Math.Pow (Math.Abs (_points [1].Y - _points [0].Y), 2));
					r2 = (int) Math.Sqrt (Math.Pow (Math.Abs (_points [2].X - _points [0].X), 2) + Math.Pow (Math.Abs (_points [2].Y - _points [0].Y), 2));
					x = _points [0].X - r1;
					y = _points [0].Y - r2;
					w = r1 * 2;
					h = r2 * 2;
					area = new Rectangle (x, y, w, h);

					_path.AddRectangle (area);
					break;
			}
		}
		/// <summary>
		/// Values outside the four types give alpha 0.
		/// </summary>
		private byte GetAlphaValue (Point pt)
		{
			switch (_gradientType) {
				case AlphaGradientType.Linear:
					return this.GetAlphaLinearValue (pt);
				case AlphaGradientType.Radial:
					return this.GetAlphaRadialValue (pt);
				case AlphaGradientType.Ellipse:
					return this.GetAlphaEllipseValue (pt);
				case AlphaGradientType.Rectangle:
					return this.GetAlphaRectangleValue (pt);
				default:
					return 0;
			}
		}
		private byte GetAlphaLinearValue (Point pt)
		{
			//绝大部分情况下都在此范围内
			if (_points [0].Y == _points [1].Y) {
				// Points share a row, so only X matters: before the start point the start factor
				// is used, past the end point the end factor, and between them a linear mix.
				if (_points [0].X < _points [1].X) {
					if (pt.X <= _points [0].X) {
						return (byte) (_blend.Factors [0] * 255);
					}
					if (pt.X >= _points [1].X) {
						return (byte) (_blend.Factors [1] * 255);
					}
					// E.g. points (0,0) and (99,0) with factors 0 and 1: pt.X = 33 gives 255 *
					// 33/99 = 85.
					return (byte) (255 * (_blend.Factors [0] + ((float) (pt.X - _points [0].X) / (_points [1].X - _points [0].X)) * (_blend.Factors [1] - _blend.Factors [0])));
				}
				else {
					if (pt.X <= _points [1].X) {
						return (byte) (_blend.Factors [1] * 255);
					}
					if (pt.X >= _points [0].X) {
						return (byte) (_blend.Factors [0] * 255);
					}
					return (byte) (255 * (_blend.Factors [0] + ((float) (_points [0].X - pt.X) / (_points [0].X - _points [1].X)) * (_blend.Factors [1] - _blend.Factors [0])));
				}
			}
			else {
				// Points differ in Y, so interpolation runs along Y only and the pixel's X is
				// ignored.
				if (_points [0].Y < _points [1].Y) {
					if (pt.Y <= _points [0].Y) {
						return (byte) (_blend.Factors [0] * 255);
					}
					if (pt.Y >= _points [1].Y) {
						return (byte) (_blend.Factors [1] * 255);
					}
					return (byte) (255 * (_blend.Factors [0] + ((float) (pt.Y - _points [0].Y) / (_points [1].Y - _points [0].Y)) * (_blend.Factors [1] - _blend.Factors [0])));
				}
				else {
					if (pt.Y <= _points [1].Y) {
						return (byte) (_blend.Factors [1] * 255);
					}
					if (pt.Y >= _points [0].Y) {
						return (byte) (_blend.Factors [0] * 255);
					}
					return (byte) (255 * (_blend.Factors [0] + ((float) (_points [0].Y - pt.Y) / (_points [0].Y - _points [1].Y)) * (_blend.Factors [1] - _blend.Factors [0])));
				}
			}
		}
		private byte GetAlphaRadialValue (Point pt)
		{
			// a is the squared horizontal offset of point 1, and d is the squared distance from
			// the centre scaled by it. At the centre d is 0 and the start factor applies; past the
			// circle (d > 1) the end factor applies. E.g. centre (50,50), point 1 (60,50), pixel
			// (55,50): d = 0.25, and factors 0 and 1 give 255 * 0.25 = 63.
			int a = (int) Math.Pow (Math.Abs (_points [1].X - _points [0].X), 2);
			double d = (Math.Pow (pt.X - _points [0].X, 2) / a) + (Math.Pow (pt.Y - _points [0].Y, 2) / a);
			if (d > 1) {
				return (byte) (_blend.Factors [1] * 255);
			}
			return (byte) (255 * (_blend.Factors [1] + (1 - d) * (_blend.Factors [0] - _blend.Factors [1])));
		}
		private byte GetAlphaEllipseValue (Point pt)
		{
			// a is point 1's X offset and b is point 2's Y offset; d is the standard ellipse
			// equation, used as in the radial case.
			int a = _points [1].X - _points [0].X;
			int b = _points [2].Y - _points [0].Y;
			double d = (Math.Pow (pt.X - _points [0].X, 2) / Math.Pow (a, 2)) + (Math.Pow (pt.Y - _points [0].Y, 2) / Math.Pow (b, 2));
			if (d > 1) {
				return (byte) (_blend.Factors [1] * 255);
			}
			return (byte) (255 * (_blend.Factors [1] + (1 - d) * (_blend.Factors [0] - _blend.Factors [1])));
		}
		private byte GetAlphaRectangleValue (Point pt)
		{
			// Uses the bounds of the path built by GetPath, rounded to whole pixels.
			Rectangle area = Rectangle.Round (_path.GetBounds ());
			double dw, dz, length;
			if (area.Contains (pt)) {
				double h_w = (double) area.Height / area.Width;
				// Wide rectangle. dw is the pixel's distance inward from the nearest edge, with
				// horizontal distance scaled by height/width, so equal dw forms nested rectangles.
				// E.g. a 200x100 area at origin with centre (100,50) and pixel (20,40): a = 20,
				// height = 10, dw = 50 - 40 = 10.
				if (area.Width > area.Height) {
					Point offsetCenter = new Point (pt.X - area.X, pt.Y - area.Y);
					Point offsetPoint0 = new Point (_points [0].X - area.X, _points [0].Y - area.Y);
					int a = offsetCenter.X;
					if (offsetCenter.X > offsetPoint0.X) {
						a = area.Width - a;
					}
					//在某个固定X处，对应的Alpha渐变的固定值，任何情况下与此宽度无关
					length = Math.Abs (_points [2].Y - _points [0].Y);
					if (offsetCenter.Y <= offsetPoint0.Y) {
						int height = (int) (h_w * a);
						if (height >= offsetCenter.Y) {
							dw = length - Math.Abs (offsetCenter.Y - offsetPoint0.Y);
						}
						else {
							dw = length - Math.Abs (height - offsetPoint0.Y);
						}
					}
					else {
						int height = area.Height - (int) (h_w * a);
						if (height <= offsetCenter.Y) {
							dw = length - Math.Abs (offsetCenter.Y - offsetPoint0.Y);
						}
						else {
							dw = length - Math.Abs (height - offsetPoint0.Y);
						}
					}

				}
				else {
					// Tall rectangle: the same steps with the roles of X and Y swapped, measured
					// against point 1's horizontal offset.
					Point offsetCenter = new Point (pt.X - area.X, pt.Y - area.Y);
					Point offsetPoint0 = new Point (_points [0].X - area.X, _points [0].Y - area.Y);
					int a = offsetCenter.Y;
					if (offsetCenter.Y > offsetPoint0.Y) {
						a = area.Height - a;
					}
					//在某个固定Y处，对应的Alpha渐变的固定值，任何情况下与此宽度无关
					length = Math.Abs (_points [1].X - _points [0].X);
					if (offsetCenter.X <= offsetPoint0.X) {
						int width = (int) (h_w * a);
						if (width >= offsetCenter.X) {
							dw = length - Math.Abs (offsetCenter.X - offsetPoint0.X);
						}
						else {
							dw = length - Math.Abs (width - offsetPoint0.X);
						}
					}
					else {
						int width = area.Width - (int) (h_w * a);
						if (width <= offsetCenter.X) {
							dw = length - Math.Abs (offsetCenter.X - offsetPoint0.X);
						}
						else {
							dw = length - Math.Abs (width - offsetPoint0.X);
						}
					}
				}
				// dw/length is 1 at the centre, giving the start factor, and 0 at the edge, giving
				// the end factor. The wide example above with factors 0 and 1 gives 255 * 0.8 =
				// 204.
				dz = 255 * (_blend.Factors [1] + (dw / length) * (_blend.Factors [0] - _blend.Factors [1]));
			}
			else {
				// Pixels outside the rectangle get the end factor.
				dz = _blend.Factors [1] * 255;
			}
			return (byte) (dz);
		}
		private byte GetAlphaPixel (byte alphaPixel, byte alphaValue)
		{
			// Existing alpha is combined with the computed one: Add clamps at 255 (200 + 100 gives
			// 255) and Subtract clamps at 0 (50 - 100 gives 0).
			switch (_mergeType) {
				case AlphaMergeType.Replace:
					return alphaValue; 
				case AlphaMergeType.UseMostOpaque:
					return (alphaValue > alphaPixel) ? alphaValue : alphaPixel;
				case AlphaMergeType.UseMostTransparent:
					return (alphaValue < alphaPixel) ? alphaValue : alphaPixel;
				case AlphaMergeType.Add: {
					int v = alphaPixel + alphaValue;
					return (v > 255) ? (byte) 255 : (byte) v;
				}
				case AlphaMergeType.Subtract: {
					int v = alphaPixel - alphaValue;
					return (v < 0) ? (byte) 0 : (byte) v;
				}
				case AlphaMergeType.LogicalAnd:
					return (byte) (alphaPixel & alphaValue);
				case AlphaMergeType.LogicalOR:
					return (byte) (alphaPixel | alphaValue);
				case AlphaMergeType.LogicalXOR:
					return (byte) (alphaPixel ^ alphaValue);
				case AlphaMergeType.UseOriginal: default:
					return alphaPixel;
			}
		}
		private double GetAngle (Point p1, Point p2)
		{
			double angle;
			// Returns the direction from p1 to p2 in degrees in [0, 360), counter-clockwise with
			// screen Y flipped so up is positive. A vertical pair gives 90 when p2 is above and
			// 270 otherwise, including equal points.
			if ((p2.X - p1.X) == 0) {
				if (p1.Y > p2.Y)
					angle = 90.0F;
				else
					angle = 270.0F;
			}
			else {
				double k = Convert.ToDouble (p1.Y - p2.Y) / Convert.ToDouble (p2.X - p1.X);
				double B = Math.Atan (k);
				angle = B * (180.0 / Math.PI);
				// Atan only covers -90..90, so these steps move the angle into the right quadrant.
				// E.g. p1 (0,0), p2 (10,10) (down-right): atan gives -45, +180 then -180 leaves
				// -45, and wrapping gives 315.
				if (((p2.X - p1.X) < 0) || ((p1.Y - p2.Y) < 0))
					angle += 180;
				if (((p2.X - p1.X) > 0) & ((p1.Y - p2.Y) < 0))
					angle -= 180;
				if (angle < 0)
					angle += 360;
			}
			return angle;
		}
	}
}
