/*
 * Checks how SVGViewControl loads a drawing from a file, a URL, a gzip file or a string, what it
 * then paints and which events it raises, and how SVGInfo reports a file's size. Most tests write
 * markup into the temp folder with Temp and then work inside OnView. OnView hosts a View in a form
 * on a new STA thread and rethrows any failure on the test thread. Pixel renders through
 * PaintSVGElements into a white bitmap, so colour checks read the control's own drawing rather
 * than the screen.
 */
using System;
using System.Drawing;
using System.IO;
using System.IO.Compression;
using System.Net;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using SVGVIEW;
using Xunit;

public class LoadTests
{
    /// <summary>
    /// Head declares the xlink prefix so that link tests can use xlink:href.
    /// </summary>
    const string Head = "<svg xmlns='http://www.w3.org/2000/svg' xmlns:xlink='http://www.w3.org/1999/xlink' width='100' height='100'>";
    /// <summary>
    /// The red rect covers the whole 100 x 100 drawing, so any sample point should read red.
    /// </summary>
    const string Red = Head + "<rect x='0' y='0' width='100' height='100' fill='red'/></svg>";

    // The control as a form hosts it; a click goes through the same handlers a real click reaches.
    internal class View : SVGViewControl
    {
        /// <summary>
        /// Same order as a real click: move, press, release, then click, all at (x, y) with the
        /// left button, so handlers that track hover or press before the click see them.
        /// </summary>
        public void ClickAt(int x, int y)
        {
            MouseEventArgs e = new MouseEventArgs(MouseButtons.Left, 1, x, y, 0);
            OnMouseMove(e);
            OnMouseDown(e);
            OnMouseUp(e);
            OnClick(e);
        }
    }

    // Runs the action on a UI thread with the control shown in a form, as the example hosts it.
    internal static void OnView(Action<View> action)
    {
        // Filled on the UI thread and rethrown after Join, so a failing assertion inside action
        // reaches the test thread.
        Exception error = null;
        Thread thread = new Thread(() =>
        {
            try
            {
                using (Form form = new Form { ClientSize = new Size(100, 100) })
                {
                    View view = new View { Dock = DockStyle.Fill };
                    form.Controls.Add(view);
                    // Showing the form and pumping messages creates the control's handle and
                    // layout before action runs.
                    form.Show();
                    Application.DoEvents();
                    // StopAnimation runs even when action fails, so no animation outlives the
                    // form.
                    try { action(view); }
                    finally { view.StopAnimation(); }
                }
            }
            catch (Exception e) { error = e; }
        });
        // Windows Forms needs a single-threaded apartment.
        thread.SetApartmentState(ApartmentState.STA);
        thread.Start();
        // Waits at most two minutes for the UI thread.
        Assert.True(thread.Join(120000), "the view did not finish");
        // The wrapper keeps the first failure as its inner exception, with its stack trace.
        if (error != null) throw new Exception(error.Message, error);
    }

    /// <summary>
    /// Names are fixed and prefixed, so each run overwrites the same file; the link test relies on
    /// this to reach svgload_target.svg by a relative href.
    /// </summary>
    internal static string Temp(string name, string text)
    {
        string file = Path.Combine(Path.GetTempPath(), "svgload_" + name);
        File.WriteAllText(file, text);
        return file;
    }

    // What the control paints at a point of its client area.
    internal static Color Pixel(SVGViewControl view, int x, int y)
    {
        using (Bitmap bmp = new Bitmap(view.Width, view.Height))
        {
            using (Graphics g = Graphics.FromImage(bmp))
            {
                // A white background lets unpainted areas read as white, which the XSL test
                // checks.
                g.Clear(Color.White);
                view.PaintSVGElements(g, null);
            }
            return bmp.GetPixel(x, y);
        }
    }

    /// <summary>
    /// The message adds GetLastError, so a failed load explains itself.
    /// </summary>
    static void AssertRed(SVGViewControl view, int x = 50, int y = 50)
    {
        Color c = Pixel(view, x, y);
        Assert.True(c.R > 200 && c.G < 60 && c.B < 60, "expected red, got " + c + " " + view.GetLastError());
    }

    [Fact]
    public void FileIsShownAndSRCChangedFires()
    {
        string file = Temp("file.svg", Red), changed = null;
        OnView(view =>
        {
            // SRCChanged should report the src exactly as it was set.
            view.SRCChanged += url => changed = url;
            view.src = file;
            AssertRed(view);
        });
        Assert.Equal(file, changed);
    }

    [Fact]
    public void UrlIsShown()
    {
        byte[] body = Encoding.UTF8.GetBytes(Red);
        // Any port from 20000 to 39999.
        int port = new Random().Next(20000, 40000);
        string url = "http://127.0.0.1:" + port + "/drawing.svg";
        using (HttpListener listener = new HttpListener())
        {
            listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
            listener.Start();
            // Registered once, so the listener answers exactly one request, which is all a single
            // load makes.
            listener.BeginGetContext(ar =>
            {
                HttpListenerContext context = listener.EndGetContext(ar);
                context.Response.ContentType = "image/svg+xml";
                context.Response.OutputStream.Write(body, 0, body.Length);
                context.Response.Close();
            }, null);
            OnView(view =>
            {
                view.src = url;
                AssertRed(view);
            });
        }
    }

    [Fact]
    public void SvgzIsUnzipped()
    {
        // The using blocks end before the load, so the gzip data is complete on disk.
        string file = Path.Combine(Path.GetTempPath(), "svgload_zipped.svgz");
        using (FileStream fs = File.Create(file))
        using (GZipStream gz = new GZipStream(fs, CompressionMode.Compress))
        {
            byte[] body = Encoding.UTF8.GetBytes(Red);
            gz.Write(body, 0, body.Length);
        }
        OnView(view =>
        {
            view.src = file;
            AssertRed(view);
        });
    }

    [Fact]
    public void StyleElementRulesApply()
    {
        // The rect has no fill attribute, so red can only come from the rule for rect; the
        // circle's class rule makes it blue. The checks sample the rect at y 25 and the circle's
        // centre at y 75.
        string file = Temp("style.svg", Head + "<style type='text/css'>rect { fill: red } .no { fill: blue }</style>" +
            "<rect x='0' y='0' width='100' height='50'/><circle class='no' cx='50' cy='75' r='20'/></svg>");
        OnView(view =>
        {
            view.src = file;
            AssertRed(view, 50, 25);
            Color c = Pixel(view, 50, 75);
            Assert.True(c.B > 200 && c.R < 60, "expected blue, got " + c);
        });
    }

    [Fact]
    public void XslTransformIsAppliedBeforeShowing()
    {
        // The first template copies the root with its attributes and wraps its children in a group
        // moved 50 right; @fill becomes red; the last template copies everything else. The blue
        // rect from 0 to 50 is therefore drawn red from 50 to 100: (75, 50) reads red and (25, 50)
        // white.
        string xsl = Temp("paint.xsl", "<xsl:stylesheet version='1.0' xmlns:xsl='http://www.w3.org/1999/XSL/Transform'>" +
            "<xsl:template match='/*'><xsl:copy><xsl:copy-of select='@*'/><g transform='translate(50,0)' xmlns='http://www.w3.org/2000/svg'><xsl:apply-templates/></g></xsl:copy></xsl:template>" +
            "<xsl:template match='@fill'><xsl:attribute name='fill'>red</xsl:attribute></xsl:template>" +
            "<xsl:template match='@*|node()'><xsl:copy><xsl:apply-templates select='@*|node()'/></xsl:copy></xsl:template>" +
            "</xsl:stylesheet>");
        string file = Temp("xsl.svg", Head + "<rect x='0' y='0' width='50' height='100' fill='blue'/></svg>");
        OnView(view =>
        {
            // Set before src so that the load applies it.
            view.XslTransform = xsl;
            view.src = file;
            AssertRed(view, 75, 50);
            Assert.Equal(Color.White.ToArgb(), Pixel(view, 25, 50).ToArgb());
        });
    }

    [Fact]
    public void SRCChangingCanCancel()
    {
        string first = Temp("first.svg", Red), second = Temp("second.svg", Red.Replace("'red'", "'blue'"));
        bool changed = false;
        OnView(view =>
        {
            view.src = first;
            // Added after the first load, so only the switch to the blue file is cancelled; the
            // red drawing stays and SRCChanged never fires for it.
            view.SRCChanging += (string url, ref bool cancel) => cancel = true;
            view.SRCChanged += url => changed = true;
            view.src = second;
            AssertRed(view);
        });
        Assert.False(changed);
    }

    [Fact]
    public void StringIsShown()
    {
        string changed = null;
        OnView(view =>
        {
            view.SRCXMLChanged += xml => changed = xml;
            view.srcXML = Red;
            AssertRed(view);
        });
        // The event should carry the exact string that was set.
        Assert.Equal(Red, changed);
    }

    [Fact]
    public void LinkToAnotherFileLoadsIt()
    {
        string target = Temp("target.svg", Red);
        // The relative href is resolved against the linking file's folder, so after the click src
        // must equal the target's full path.
        string file = Temp("link.svg", Head + "<a xlink:href='svgload_target.svg'><rect x='0' y='0' width='100' height='100' fill='blue'/></a></svg>");
        OnView(view =>
        {
            view.src = file;
            view.ClickAt(50, 50);
            Assert.Equal(target, view.src);
            AssertRed(view);
        });
    }

    [Fact]
    public void LinkToAViewZoomsToItsViewBox()
    {
        // The view's viewBox is the lower right quarter, filled by the red rect from x 50. After
        // the zoom the scale is 2, so view point (10, 90) maps to drawing point (55, 95), inside
        // the red rect.
        string file = Temp("view.svg", Head + "<view id='v' viewBox='50 50 50 50'/>" +
            "<a xlink:href='#v'><rect x='0' y='0' width='50' height='100' fill='blue'/></a>" +
            "<rect x='50' y='0' width='50' height='100' fill='red'/></svg>");
        OnView(view =>
        {
            view.src = file;
            view.ClickAt(25, 50);
            AssertRed(view, 10, 90);
        });
    }

    [Fact]
    public void ViewSourceShowsTheSource()
    {
        string file = Temp("source.svg", Red), shown = null;
        OnView(view =>
        {
            view.src = file;
            // Registered before ViewSource so that, once the source window is up and the loop
            // idles, it reads that window's first control, unsubscribes and closes it.
            EventHandler idle = null;
            idle = (s, e) =>
            {
                foreach (Form f in Application.OpenForms)
                    if (f is ViewSourceForm)
                    {
                        Application.Idle -= idle;
                        shown = f.Controls[0].Text;
                        f.Close();
                        return;
                    }
            };
            Application.Idle += idle;
            view.ViewSource();
        });
        // The source is rewritten with double quotes, although the file used fill='red'.
        Assert.Contains("fill=\"red\"", shown);
    }

    [Fact]
    public void InfoGivesTheSize()
    {
        string file = Temp("size.svg", "<svg xmlns='http://www.w3.org/2000/svg' width='120' height='80'/>");
        // The root's width and height give the size.
        Assert.Equal(new SizeF(120, 80), SVGInfo.GetInfo(file).Size);
    }

    [Fact]
    public void MissingFileOrBadTextLeavesNoDocumentAndSaysWhy()
    {
        string missing = Path.Combine(Path.GetTempPath(), "svgload_missing.svg");
        bool changed = false;
        OnView(view =>
        {
            view.SRCChanged += url => changed = true;
            view.src = missing;
            // A failed load leaves no document, and the error names the file.
            Assert.Null(view.Document);
            Assert.Contains("svgload_missing.svg", view.GetLastError());
            // The unclosed rect is malformed XML; its error replaces the earlier one, which no
            // longer names the missing file. SRCChanged fires for neither load.
            view.srcXML = "<svg xmlns='http://www.w3.org/2000/svg'><rect></svg>";
            Assert.Null(view.Document);
            Assert.DoesNotContain("svgload_missing.svg", view.GetLastError());
        });
        Assert.False(changed);
    }

    [Fact]
    public void UrlNotFoundIsReported()
    {
        // A range apart from UrlIsShown's, from 40000 to 59999.
        int port = new Random().Next(40000, 60000);
        using (HttpListener listener = new HttpListener())
        {
            listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
            listener.Start();
            listener.BeginGetContext(ar =>
            {
                HttpListenerContext context = listener.EndGetContext(ar);
                // An empty 404 reply; the error text must include the status code.
                context.Response.StatusCode = 404;
                context.Response.Close();
            }, null);
            OnView(view =>
            {
                view.src = "http://127.0.0.1:" + port + "/none.svg";
                Assert.Null(view.Document);
                Assert.Contains("404", view.GetLastError());
            });
        }
    }

    [Fact]
    public void IdAfterTheFileNameZoomsToThatElement()
    {
        // #part zooms to the red rect from 50 to 100, so view point (10, 10) maps to about (55,
        // 55), inside it.
        string file = Temp("part.svg", Head + "<rect x='0' y='0' width='50' height='100' fill='blue'/>" +
            "<rect id='part' x='50' y='50' width='50' height='50' fill='red'/></svg>");
        OnView(view =>
        {
            view.src = file + "#part";
            AssertRed(view, 10, 10);
        });
    }

    [Fact]
    public void UndeclaredXlinkPrefixIsDeclaredForTheLoad()
    {
        // An undeclared prefix is a namespace error for an XML parser, so the load must declare
        // xlink itself.
        string file = Temp("xlink.svg", "<svg xmlns='http://www.w3.org/2000/svg' width='100' height='100'>" +
            "<a xlink:href='#x'><rect x='0' y='0' width='100' height='100' fill='red'/></a></svg>");
        OnView(view =>
        {
            view.src = file;
            AssertRed(view);
        });
        // Read from a stream that cannot seek, such as an unzipping one, it loads as well.
        MemoryStream zipped = new MemoryStream();
        // leaveOpen keeps the MemoryStream usable after the gzip stream is disposed, which writes
        // the end of the compressed data.
        using (GZipStream gz = new GZipStream(zipped, CompressionMode.Compress, true))
        {
            byte[] body = File.ReadAllBytes(file);
            gz.Write(body, 0, body.Length);
        }
        // Rewinds so that the decompressing stream reads from the start.
        zipped.Position = 0;
        // The server-side renderer writes a 100 x 100 PNG at 96 dpi and must report success.
        Assert.True(new SVGServerSide().SaveAs(new MemoryStream(), new GZipStream(zipped, CompressionMode.Decompress), 100, 100, 96,
            System.Drawing.Imaging.ImageFormat.Png, System.Drawing.Imaging.PixelFormat.Format32bppArgb));
    }

    [Fact]
    public void LinkToAnUnknownIdLeavesTheView()
    {
        // The href names no element, so the click must keep src and the unzoomed view: both the
        // top left and bottom right corners stay red.
        string file = Temp("unknown.svg", Head + "<a xlink:href='#nothing'><rect x='0' y='0' width='100' height='100' fill='red'/></a></svg>");
        OnView(view =>
        {
            view.src = file;
            view.ClickAt(50, 50);
            Assert.Equal(file, view.src);
            AssertRed(view, 5, 5);
            AssertRed(view, 95, 95);
        });
    }

    /// <summary>
    /// A viewBox wins over width and height (30 x 20, not 300 x 200); when only one of width and
    /// height is given, the other copies it.
    /// </summary>
    [Theory]
    [InlineData("width='300' height='200' viewBox='0 0 30 20'", 30, 20)]
    [InlineData("width='50'", 50, 50)]
    [InlineData("height='40'", 40, 40)]
    public void SizeRules(string attributes, float width, float height)
    {
        string file = Temp("rules.svg", "<svg xmlns='http://www.w3.org/2000/svg' " + attributes + "/>");
        Assert.Equal(new SizeF(width, height), SVGInfo.GetInfo(file).Size);
    }

    [Fact]
    public void StyleKeepsTheSize()
    {
        // A style element must not change the size read from the root.
        string file = Temp("styled.svg", "<svg xmlns='http://www.w3.org/2000/svg' width='200' height='150'><style type='text/css'>rect { fill: red }</style></svg>");
        Assert.Equal(new SizeF(200, 150), SVGInfo.GetInfo(file).Size);
    }

    [Fact]
    public void InfoOfAMissingOrBrokenFileThrows()
    {
        // A missing file and malformed text each throw a plain Exception whose message says why.
        Assert.Contains("does not exist", Assert.Throws<Exception>(() => SVGInfo.GetInfo(Path.Combine(Path.GetTempPath(), "svgload_none.svg"))).Message);
        Assert.Contains("Invalid svg", Assert.Throws<Exception>(() => SVGInfo.GetInfo(Temp("broken.svg", "<svg"))).Message);
    }
}
