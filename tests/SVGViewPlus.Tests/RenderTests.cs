/*
 * Renders small SVG fragments through SVGServerSide and checks pixels, so each case names a point
 * that must take the paint and one that must stay white. Render wraps the fragment in a root svg
 * of the given size and writes it to a temporary file. It renders that file at 96 dpi into an ARGB
 * PNG in memory and returns a Bitmap for the test to dispose. AssertColor and InkBounds turn raw
 * pixels into tolerant checks.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Globalization;
using System.IO;
using System.Threading;
using SVGVIEW;
using Xunit;

public class RenderTests
{
    // Writes the drawing to a file and renders it the way the server-side export does.
    internal static Bitmap Render(string body, int width = 100, int height = 100)
    {
        string file = Path.GetTempFileName();
        File.WriteAllText(file, "<svg xmlns=\"http://www.w3.org/2000/svg\" width=\"" + width + "\" height=\"" + height + "\">" + body + "</svg>");
        MemoryStream png = new MemoryStream();
        new SVGServerSide().SaveAs(png, file, width, height, 96, ImageFormat.Png, PixelFormat.Format32bppArgb);
        File.Delete(file);
        // The MemoryStream stays open because a Bitmap built from a stream keeps reading from it
        // for as long as the Bitmap lives.
        return new Bitmap(png);
    }

    static void AssertColor(Color expected, Color actual)
    {
        // Each channel may differ by less than 40. Against Color.Red (255, 0, 0), an antialiased
        // (230, 10, 10) passes, while (200, 0, 0) fails because 255 minus 200 is 55.
        Assert.True(Math.Abs(expected.R - actual.R) < 40 && Math.Abs(expected.G - actual.G) < 40 && Math.Abs(expected.B - actual.B) < 40,
            "expected " + expected + " got " + actual);
    }

    /// <summary>
    /// Transforms act right to left. scale(2) translate(40,10) first moves the 10 by 10 rect to
    /// 40..50, 10..20 and then doubles it to 80..100, 20..40, so (90,30) is red and (55,25) white.
    /// rotate(90 50 50) maps (x, y) to (100 minus y, x), turning the 100 by 20 bar into the strip x
    /// 80..100.
    /// </summary>
    [Theory]
    [InlineData("<rect x='20' y='30' width='40' height='20' fill='red'/>", 25, 35, 65, 35)]
    [InlineData("<circle cx='50' cy='50' r='30' fill='red'/>", 50, 50, 25, 25)]
    [InlineData("<path d='M10 10 L90 10 L10 90 Z' fill='red'/>", 20, 20, 80, 80)]
    [InlineData("<g transform='translate(50,20) scale(2)'><rect width='10' height='10' fill='red'/></g>", 65, 35, 5, 5)]
    [InlineData("<rect width='10' height='10' fill='red' transform='scale(2) translate(40,10)'/>", 90, 30, 55, 25)]
    [InlineData("<rect width='100' height='20' fill='red' transform='rotate(90 50 50)'/>", 95, 50, 50, 5)]
    [InlineData("<g transform='scale(100)'><path d='M0 0 H.5 V1 H0 Z' fill='red'/></g>", 25, 50, 75, 50)]
    [InlineData("<marker id='m'><rect width='4' height='4' fill='blue'/></marker><path d='M10 10' stroke='red' marker-start='url(#m)' marker-end='url(#m)'/>" +
        "<rect x='50' y='50' width='40' height='40' fill='red'/>", 70, 70, 30, 30)]
    [InlineData("<defs><linearGradient id='g' x1='0' y1='0' x2='1' y2='0'><stop offset='0' stop-color='red'/><stop offset='0.5' stop-color='red'/>" +
        "</linearGradient></defs><rect width='100' height='50' fill='url(#g)'/>", 95, 25, 50, 75)]
    [InlineData("<defs><pattern id='p' x='10' width='10' height='10' patternUnits='userSpaceOnUse'><rect width='10' height='10' fill='red'/></pattern></defs>" +
        "<rect width='100' height='50' fill='url(#p)'/>", 55, 25, 50, 75)]
    [InlineData("<defs><symbol id='s' viewBox='10 10 20 20'><rect x='10' y='10' width='20' height='20' fill='red'/></symbol></defs>" +
        "<use xmlns:xlink='http://www.w3.org/1999/xlink' xlink:href='#s' width='40' height='40'/>", 5, 5, 45, 45)]
    [InlineData("<pageSet transform='translate(50,0)'/><rect width='40' height='40' fill='red'/>", 20, 20, 70, 20)]
    [InlineData("<defs><pattern id='a' width='10' height='10' patternUnits='userSpaceOnUse'><rect width='10' height='10' fill='red'/></pattern>" +
        "<pattern id='b' xmlns:xlink='http://www.w3.org/1999/xlink' xlink:href='#a'/></defs><rect width='100' height='50' fill='url(#b)'/>", 50, 25, 50, 75)]
    public void ShapeIsPaintedInsideAndNotOutside(string body, int inX, int inY, int outX, int outY)
    {
        using (Bitmap bmp = Render(body))
        {
            AssertColor(Color.Red, bmp.GetPixel(inX, inY));
            AssertColor(Color.White, bmp.GetPixel(outX, outY));
        }
    }

    // A red image 20 wide and 10 high, drawn into a box 100 wide and 30 high.
    [Theory]
    [InlineData("none", 90, 15, 50, 50)]
    [InlineData("xMinYMin meet", 40, 15, 70, 15)]
    [InlineData("xMidYMid meet", 25, 15, 10, 15)]
    [InlineData("xMaxYMax meet", 50, 15, 30, 15)]
    public void ImageIsFittedAsPreserveAspectRatioSays(string preserve, int inX, int inY, int outX, int outY)
    {
        // With meet, the 20 by 10 image scales by min(100/20, 30/10) = 3 to 60 by 30. So xMinYMin
        // covers x 0..60, xMidYMid covers 20..80 and xMaxYMax covers 40..100. With none, the image
        // stretches over the whole box, whose bottom is above y 50.
        using (Bitmap bmp = Render("<image x='0' y='0' width='100' height='30' preserveAspectRatio='" + preserve + "' " +
            "xlink:href='data:image/png;base64,iVBORw0KGgoAAAANSUhEUgAAABQAAAAKCAIAAAA7N+mxAAAAFUlEQVR4nGP4z8BANiJf56jmEaMZADFExzl02osRAAAAAElFTkSuQmCC' " +
            "xmlns:xlink='http://www.w3.org/1999/xlink'/>"))
        {
            AssertColor(Color.Red, bmp.GetPixel(inX, inY));
            AssertColor(Color.White, bmp.GetPixel(outX, outY));
        }
    }

    [Fact]
    public void LinearGradientRunsFromFirstToLastStop()
    {
        using (Bitmap bmp = Render("<defs><linearGradient id='g' x1='0' y1='0' x2='1' y2='0'>" +
            "<stop offset='0' stop-color='red'/><stop offset='1' stop-color='blue'/></linearGradient></defs>" +
            "<rect x='0' y='0' width='100' height='100' fill='url(#g)'/>"))
        {
            // The gradient spans the rect's bounding box, so x 2 and x 97 sit at the end stops and
            // x 50 near an even mix, with R and B each about 128.
            AssertColor(Color.Red, bmp.GetPixel(2, 50));
            AssertColor(Color.Blue, bmp.GetPixel(97, 50));
            Color middle = bmp.GetPixel(50, 50);
            Assert.InRange(middle.R, 80, 175);
            Assert.InRange(middle.B, 80, 175);
        }
    }

    /// <summary>
    /// Right stays -1 when no pixel matches, giving Rectangle.Empty. Otherwise right and bottom get
    /// one added so they are exclusive: a single ink pixel at (3, 4) gives X 3, Y 4, width 1,
    /// height 1.
    /// </summary>
    static Rectangle InkBounds(Bitmap bmp, Func<Color, bool> isInk)
    {
        int left = int.MaxValue, top = int.MaxValue, right = -1, bottom = -1;
        for (int y = 0; y < bmp.Height; y++)
            for (int x = 0; x < bmp.Width; x++)
                if (isInk(bmp.GetPixel(x, y)))
                {
                    left = Math.Min(left, x); right = Math.Max(right, x);
                    top = Math.Min(top, y); bottom = Math.Max(bottom, y);
                }
        return right < 0 ? Rectangle.Empty : Rectangle.FromLTRB(left, top, right + 1, bottom + 1);
    }

    [Fact]
    public void TextSitsOnItsBaselineAndTspanGoesOnAfterIt()
    {
        using (Bitmap bmp = Render("<text x='10' y='60' font-size='40' fill='red'>HH<tspan fill='blue'>H</tspan></text>", 200, 100))
        {
            // The strict thresholds leave out antialiased edges. H has no descender, so the red
            // bottom should land on the baseline at y 60, and the blue H must begin within 10
            // pixels after the red ink ends.
            Rectangle red = InkBounds(bmp, c => c.R > 200 && c.G < 80 && c.B < 80);
            Rectangle blue = InkBounds(bmp, c => c.B > 200 && c.R < 80 && c.G < 80);
            Assert.InRange(red.Left, 10, 16);
            Assert.InRange(red.Bottom, 58, 62);
            Assert.InRange(red.Top, 25, 35);
            Assert.InRange(blue.Left, red.Right, red.Right + 10);
            Assert.InRange(blue.Bottom, 58, 62);
        }
    }

    [Fact]
    public void TextAnchorPutsTheMiddleOrTheEndOnX()
    {
        using (Bitmap bmp = Render("<text x='100' y='40' font-size='30' fill='red' text-anchor='middle'>HHH</text>" +
            "<text x='100' y='90' font-size='30' fill='blue' text-anchor='end'>HHH</text>", 200, 100))
        {
            Rectangle middle = InkBounds(bmp, c => c.R > 200 && c.G < 80 && c.B < 80);
            Rectangle end = InkBounds(bmp, c => c.B > 200 && c.R < 80 && c.G < 80);
            // Width / 2 is integer division, so the measured centre rounds down.
            Assert.InRange(middle.Left + middle.Width / 2, 96, 104);
            Assert.InRange(end.Right, 92, 101);
        }
    }

    [Fact]
    public void DecimalsReadTheSameUnderACommaDecimalCulture()
    {
        CultureInfo culture = Thread.CurrentThread.CurrentCulture;
        // Under a comma-decimal culture, "20.5" would be misread if parsing followed the thread
        // culture. Only the frozen animated width of 40.5 carries the rect from 20.5 to 61, which
        // is past x 55 but short of x 70.
        Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
        try
        {
            using (Bitmap bmp = Render("<rect x='20.5' y='20.5' width='1' height='40.5' fill='red'><animate attributeName='width' from='40.5' to='40.5' dur='1s' fill='freeze'/></rect>"))
            {
                AssertColor(Color.Red, bmp.GetPixel(55, 40));
                AssertColor(Color.White, bmp.GetPixel(70, 40));
            }
        }
        finally { Thread.CurrentThread.CurrentCulture = culture; }
    }
}
