/*
 * Checks the two rendering entry points that work outside a window. SVGServerSide.SaveAs renders
 * from a stream or a path into an encoded image stream. SVGUIElement loads a drawing, paints it
 * into a Graphics and caches a bitmap until its size changes. Failing calls must throw with a
 * telling message and leave the thread culture as it was.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Globalization;
using System.IO;
using System.Text;
using System.Threading;
using SVGVIEW;
using Xunit;

public class SaveTests
{
    /// <summary>
    /// A red square covering 20..60 on both axes, so (40, 40) is inside and (80, 80) is outside.
    /// </summary>
    const string Drawing = "<svg xmlns=\"http://www.w3.org/2000/svg\" width=\"100\" height=\"100\"><rect x='20' y='20' width='40' height='40' fill='red'/></svg>";

    /// <summary>
    /// Loose bounds, because JPEG compression shifts the colours of a flat fill.
    /// </summary>
    static bool IsRed(Color c) { return c.R > 200 && c.G < 60 && c.B < 60; }

    [Fact]
    public void ServerSideRendersAnSvgStreamIntoAnImageStream()
    {
        MemoryStream jpg = new MemoryStream();
        Assert.True(new SVGServerSide().SaveAs(jpg, new MemoryStream(Encoding.UTF8.GetBytes(Drawing)), 100, 100, 72, ImageFormat.Jpeg, PixelFormat.Format24bppRgb));
        // Writing leaves the MemoryStream positioned at its end, so it is rewound before decoding.
        jpg.Position = 0;
        using (Bitmap bmp = new Bitmap(jpg))
        {
            Assert.Equal(ImageFormat.Jpeg, bmp.RawFormat);
            Assert.True(IsRed(bmp.GetPixel(40, 40)));
            Assert.False(IsRed(bmp.GetPixel(80, 80)));
        }
    }

    [Fact]
    public void ServerSideRefusesNullStreamsAndMissingOrBrokenInput()
    {
        SVGServerSide server = new SVGServerSide();
        // Assert.Throws<Exception> requires exactly System.Exception, so a more specific type such
        // as ArgumentNullException would fail these checks.
        Assert.Throws<Exception>(() => server.SaveAs(null, new MemoryStream(), 10, 10, 96, ImageFormat.Png, PixelFormat.Format32bppArgb));
        Assert.Contains("does not exist", Assert.Throws<Exception>(() => server.SaveAs(new MemoryStream(), "/nonexistent/x.svg", 10, 10, 96, ImageFormat.Png, PixelFormat.Format32bppArgb)).Message);
        Assert.Contains("SVGLoad failed", Assert.Throws<Exception>(() => server.SaveAs(new MemoryStream(), new MemoryStream(Encoding.UTF8.GetBytes("<svg")), 10, 10, 96, ImageFormat.Png, PixelFormat.Format32bppArgb)).Message);
    }

    [Fact]
    public void StaticElementLoadsPaintsAndCachesItsBitmap()
    {
        using (SVGUIElement element = new SVGUIElement())
        {
            Assert.True(element.Load(new MemoryStream(Encoding.UTF8.GetBytes(Drawing)), 100, 100, 96));
            Bitmap cache = element.GetBitmapCache();
            // The second call must return the same bitmap, because the cache is reused while
            // nothing changes.
            Assert.Same(cache, element.GetBitmapCache());
            using (Bitmap target = new Bitmap(100, 100))
            {
                using (Graphics g = Graphics.FromImage(target))
                {
                    g.Clear(Color.White);
                    element.Paint(g);
                }
                Assert.True(IsRed(target.GetPixel(40, 40)));
                Assert.False(IsRed(target.GetPixel(80, 80)));
            }
            element.Width = 200;
            // Changing Width drops the cache, and the next cache is built at the new width of 200.
            Assert.NotSame(cache, element.GetBitmapCache());
            Assert.Equal(200, element.GetBitmapCache().Width);
        }
    }

    [Fact]
    public void StaticElementLoadThatFailsLeavesTheThreadCultureAsItWas()
    {
        CultureInfo before = Thread.CurrentThread.CurrentCulture;
        Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
        try
        {
            using (SVGUIElement element = new SVGUIElement())
            {
                Assert.Throws<Exception>(() => element.Load("/nonexistent/x.svg", 10, 10, 96));
                // Each failure path, first a missing file and then broken XML, must leave de-DE's
                // comma separator in place.
                Assert.Equal(",", Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator);
                Assert.Throws<Exception>(() => element.Load(new MemoryStream(Encoding.UTF8.GetBytes("<svg")), 10, 10, 96));
                Assert.Equal(",", Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator);
            }
        }
        finally { Thread.CurrentThread.CurrentCulture = before; }
    }
}
