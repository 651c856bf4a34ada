/*
 * Checks the alpha commands on bitmaps filled with one colour at a chosen alpha. Each test runs a
 * command and compares the GetPixel alpha at chosen points with merge results, gradient ramps, a
 * grey mask or the untouched value.
 */
using System.Drawing;
using Jalterel.Drawing.Imaging.Effects;
using Xunit;

namespace JalterelDrawing.Tests
{
	public class AlphaCommandTests
	{
		static Bitmap Image (int width, int height, int alpha)
		{
			Bitmap b = new Bitmap (width, height);
			for (int y = 0; y < height; y++)
				for (int x = 0; x < width; x++)
					b.SetPixel (x, y, Color.FromArgb (alpha, 10, 20, 30));
			return b;
		}

		/// <summary>
		/// Rows are type, value, original alpha and expected alpha. Add caps at 255 (100 + 200
		/// gives 255). Subtract takes original minus value, floored at 0 (50 - 100 gives 0). For
		/// LogicalAnd, 0x0F AND 0xFC is 0x0C.
		/// </summary>
		[Theory]
		[InlineData (AlphaMergeType.Replace, 100, 200, 100)]
		[InlineData (AlphaMergeType.UseMostOpaque, 100, 200, 200)]
		[InlineData (AlphaMergeType.UseMostTransparent, 100, 200, 100)]
		[InlineData (AlphaMergeType.Add, 100, 200, 255)]
		[InlineData (AlphaMergeType.Add, 50, 100, 150)]
		[InlineData (AlphaMergeType.Subtract, 100, 50, 0)]
		[InlineData (AlphaMergeType.Subtract, 50, 100, 50)]
		[InlineData (AlphaMergeType.LogicalAnd, 0x0F, 0xFC, 0x0C)]
		[InlineData (AlphaMergeType.LogicalOR, 0x0F, 0xF0, 0xFF)]
		[InlineData (AlphaMergeType.LogicalXOR, 0xFF, 0x0F, 0xF0)]
		[InlineData (AlphaMergeType.UseOriginal, 100, 200, 200)]
		public void AlphaValueMergesWithEachType (AlphaMergeType type, int value, int original, int expected)
		{
			using (Bitmap b = Image (3, 2, original)) {
				new SetAlphaValueCommand ((byte) value, type).Run (b);
				Assert.Equal (expected, b.GetPixel (2, 1).A);
				// Only the low 24 bits, the RGB part, are compared, because the merge must leave
				// the colour alone.
				Assert.Equal (Color.FromArgb (10, 20, 30).ToArgb () & 0xFFFFFF, b.GetPixel (2, 1).ToArgb () & 0xFFFFFF);
			}
		}

		[Fact]
		public void LinearGradientRisesAlongX ()
		{
			using (Bitmap b = Image (101, 3, 255)) {
				new SetAlphaGradientCommand (AlphaGradientType.Linear, new[] { new Point (0, 0), new Point (100, 0) }).Run (b);
				Assert.Equal (0, b.GetPixel (0, 1).A);
				// x = 25 is a quarter of the way along the line; 255 / 4 = 63.75, which is
				// expected as 63.
				Assert.Equal (63, b.GetPixel (25, 1).A);
				Assert.Equal (255, b.GetPixel (100, 1).A);
			}
		}

		[Fact]
		public void DefaultGradientIsBlackToWhiteAcrossTheImage ()
		{
			using (Bitmap b = Image (101, 3, 255)) {
				new SetAlphaGradientCommand ().Run (b);
				Assert.Equal (0, b.GetPixel (0, 0).A);
				// With no arguments the ramp spans the image's width, so the middle column sits
				// near half of 255.
				Assert.InRange (b.GetPixel (50, 0).A, 120, 135);
				Assert.Equal (255, b.GetPixel (100, 2).A);
			}
		}

		[Theory]
		[InlineData (AlphaGradientType.Radial)]
		[InlineData (AlphaGradientType.Ellipse)]
		[InlineData (AlphaGradientType.Rectangle)]
		public void ShapedGradientIsOpaqueAtCentreAndClearOutside (AlphaGradientType type)
		{
			using (Bitmap b = Image (100, 100, 128)) {
				// The other points lie 30 right of and 20 below the centre (50, 50), so (2, 2) is
				// outside each shape and (65, 50) is halfway out.
				new SetAlphaGradientCommand (type, new[] { new Point (50, 50), new Point (80, 50), new Point (50, 70) }).Run (b);
				Assert.True (b.GetPixel (50, 50).A > 230);
				Assert.Equal (0, b.GetPixel (2, 2).A);
				Assert.True (b.GetPixel (50, 50).A > b.GetPixel (65, 50).A);
			}
		}

		[Fact]
		public void MaskSetsAlphaOnlyInsideDestinationRectangle ()
		{
			using (Bitmap b = Image (40, 20, 255))
			using (Bitmap mask = new Bitmap (40, 20)) {
				using (Graphics g = Graphics.FromImage (mask)) {
					g.Clear (Color.FromArgb (255, 64, 64, 64));
					g.FillRectangle (new SolidBrush (Color.FromArgb (255, 191, 191, 191)), 20, 0, 20, 20);
				}
				// The mask is grey 64 left of x = 20 and 191 from there on. The rectangle covers x
				// 10 to 29 and y 5 to 14, so (15, 2) lies above it and keeps 255.
				new SetAlphaFromMaskCommand (mask) { DestinationRectangle = new Rectangle (10, 5, 20, 10) }.Run (b);
				Assert.Equal (191, b.GetPixel (25, 10).A);
				Assert.Equal (64, b.GetPixel (15, 10).A);
				Assert.Equal (255, b.GetPixel (15, 2).A);
			}
		}

		[Fact]
		public void ZeroRadiusLeavesImageUntouched ()
		{
			using (Bitmap b = Image (10, 10, 77)) {
				new SetAlphaGradientCommand (AlphaGradientType.Radial, new[] { new Point (5, 5), new Point (5, 5) }).Run (b);
				Assert.Equal (77, b.GetPixel (5, 5).A);
			}
		}
	}
}
