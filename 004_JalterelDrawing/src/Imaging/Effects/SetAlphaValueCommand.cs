/*
 * Sets every pixel's alpha in a bitmap to one fixed value, or merges that value with the existing
 * alpha. Run casts the image to Bitmap, locks it as 32bpp ARGB, and passes each pixel's alpha byte
 * through GetAlphaPixel according to MergeType. Colour channels are never changed.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;

namespace Jalterel.Drawing.Imaging.Effects
{
	/// <summary>
	/// Alpha合并方式
	/// </summary>
	public enum AlphaMergeType {
		/// <summary>
		/// 直接替换原Alpha值
		/// </summary>
		Replace, 
		/// <summary>
		/// 使用最大的Alpha值
		/// </summary>
		UseMostOpaque, 
		/// <summary>
		/// 使用最小的Alpha值
		/// </summary>
		UseMostTransparent, 
		/// <summary>
		/// 原Alpha值加上指定值
		/// </summary>
		Add, 
		/// <summary>
		/// 原Alpha值减去指定值
		/// </summary>
		Subtract, 
		/// <summary>
		/// 原AlphaAnd操作
		/// </summary>
		LogicalAnd, 
		/// <summary>
		/// 原AlphaOR操作
		/// </summary>
		LogicalOR, 
		/// <summary>
		/// 原AlphaXOR操作
		/// </summary>
		LogicalXOR, 
		/// <summary>
		/// 保持原Alpha不变
		/// </summary>
		UseOriginal
	}
	/// <summary>
	/// Alpha Value设置命令
	/// </summary>
	public class SetAlphaValueCommand : ImageCommand
	{
		private byte _alphaValue;
		private AlphaMergeType _mergeType;
		/// <summary>
		/// Alpha值
		/// </summary>
		public byte AlphaValue {
			get {
				return _alphaValue;
			}
			set {
				_alphaValue = value;
			}
		}
		/// <summary>
		/// 合并方式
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
		/// 无参Construct
		/// </summary>
		public SetAlphaValueCommand ()
		{
			// The defaults are fully opaque and Replace; the other constructors start from these
			// and then override them.
			this._alphaValue = 255;
			this._mergeType = AlphaMergeType.Replace;
		}
		/// <summary>
		/// Alpha值
		/// </summary>
		/// <param name="alphaValue"></param>
		public SetAlphaValueCommand (byte alphaValue)
		{
			this._alphaValue = 255;
			this._mergeType = AlphaMergeType.Replace;
			this.AlphaValue = alphaValue;
		}
		/// <summary>
		/// 合并方式
		/// </summary>
		/// <param name="alphaValue"></param>
		/// <param name="mergeType"></param>
		public SetAlphaValueCommand (byte alphaValue, AlphaMergeType mergeType)
		{
			this._alphaValue = 255;
			this._mergeType = AlphaMergeType.Replace;
			this.AlphaValue = alphaValue;
			this.MergeType = mergeType;
		}
		/// <summary>
		/// 执行命令
		/// </summary>
		/// <param name="image"></param>
		public override void Run (Image image)
		{
			// The cast throws InvalidCastException when the image is not a Bitmap.
			this.SetAlphaValue ((Bitmap) image);
		}
		private void SetAlphaValue (Bitmap image)
		{
			BitmapData bd = image.LockBits (new Rectangle (0, 0, image.Width, image.Height), ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb);
			int width = image.Width;
			int height = image.Height;
			int stride = bd.Stride;
			IntPtr scan0 = bd.Scan0;
			unsafe {
				byte* p = (byte*) (void*) scan0;
				for (int y = 0; y < height; y++) {
					for (int x = 0; x < width; x++) {
						// Byte 3 of each 4-byte pixel is alpha in the 32bpp ARGB layout; rows are
						// reached through the stride.
						p [y * stride + x * 4 + 3] = this.GetAlphaPixel (p [y * stride + x * 4 + 3]);
					}
				}
			}
			image.UnlockBits (bd);
		}
		private byte GetAlphaPixel (byte alphaPixel)
		{
			// Add and Subtract clamp to 0..255; the logical modes work bit by bit, e.g. LogicalAnd
			// of 200 and 100 gives 64. Unknown modes keep the original alpha.
			switch (_mergeType) {
				case AlphaMergeType.Replace:
					return _alphaValue;
				case AlphaMergeType.UseMostOpaque:
					return (_alphaValue > alphaPixel) ? _alphaValue : alphaPixel;
				case AlphaMergeType.UseMostTransparent:
					return (_alphaValue < alphaPixel) ? _alphaValue : alphaPixel;
				case AlphaMergeType.Add: {
					int v = alphaPixel + _alphaValue;
					return (v > 255) ? (byte) 255 : (byte) v;
				}
				case AlphaMergeType.Subtract: {
					int v = alphaPixel - _alphaValue;
					return (v < 0) ? (byte) 0 : (byte) v;
				}
				case AlphaMergeType.LogicalAnd:
					return (byte) (alphaPixel & _alphaValue);
				case AlphaMergeType.LogicalOR:
					return (byte) (alphaPixel | _alphaValue);
				case AlphaMergeType.LogicalXOR:
					return (byte) (alphaPixel ^ _alphaValue);
				case AlphaMergeType.UseOriginal: default:
					return alphaPixel;
			}
		}
	}
}
