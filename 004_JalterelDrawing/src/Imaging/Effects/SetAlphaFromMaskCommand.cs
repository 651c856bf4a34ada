using System;
using System.Drawing;
using System.Drawing.Imaging;

namespace Jalterel.Drawing.Imaging.Effects
{
	/// <summary>
	/// 用灰度Mask设置图象Alpha值
	/// </summary>
	public class SetAlphaFromMaskCommand : ImageCommand
	{
		private Bitmap _mask;
		private Rectangle _destinationRectangle;
		/// <summary>
		/// 目标图象区域（Empty表示整个图象）
		/// </summary>
		public Rectangle DestinationRectangle {
			get {
				return _destinationRectangle;
			}
			set {
				_destinationRectangle = value;
			}
		}
		public SetAlphaFromMaskCommand (Bitmap mask)
		{
			_mask = mask;
			_destinationRectangle = Rectangle.Empty;
		}
		/// <summary>
		/// The grey level of the mask pixel at the same position becomes the pixel's alpha; only
		/// pixels inside DestinationRectangle, the image and the mask are changed.
		/// </summary>
		public override void Run (Image image)
		{
			Bitmap bitmap = (Bitmap) image;
			Rectangle area = new Rectangle (0, 0, bitmap.Width, bitmap.Height);
			if (!_destinationRectangle.IsEmpty) {
				area.Intersect (_destinationRectangle);
			}
			area.Intersect (new Rectangle (0, 0, _mask.Width, _mask.Height));
			if (area.Width <= 0 || area.Height <= 0) {
				return;
			}
			// Both are locked whole and the area walked by offset: libgdiplus writes the bits of a
			// locked rectangle that does not start at 0,0 back at 0,0.
			BitmapData bd = bitmap.LockBits (new Rectangle (0, 0, bitmap.Width, bitmap.Height), ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb);
			BitmapData md = _mask.LockBits (new Rectangle (0, 0, _mask.Width, _mask.Height), ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb);
			unsafe {
				byte* p = (byte*) (void*) bd.Scan0;
				byte* m = (byte*) (void*) md.Scan0;
				for (int y = area.Top; y < area.Bottom; y++) {
					for (int x = area.Left; x < area.Right; x++) {
						byte* mp = m + y * md.Stride + x * 4;
						p [y * bd.Stride + x * 4 + 3] = (byte) ((mp [0] + mp [1] + mp [2]) / 3);
					}
				}
			}
			_mask.UnlockBits (md);
			bitmap.UnlockBits (bd);
		}
	}
}
