using System;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;
using SVGVIEW;
using Xunit;

// The tests that look at the screen share one place on it, so they run one after another.
[CollectionDefinition("Screen", DisableParallelization = true)]
public class ScreenCollection { }

// An SVGViewControl on a form of its own UI thread, as the example shows it. Every wait is bounded;
// Dispose stops the animation and closes the form.
sealed class LiveView : IDisposable
{
    internal const int Size = 200;
    Form form;
    Thread ui;
    public PointerView View;

    // Raises the control's own mouse events, as Windows Forms does for the pointer.
    public class PointerView : SVGViewControl
    {
        public void Move(int x, int y) { OnMouseMove(new MouseEventArgs(MouseButtons.None, 0, x, y, 0)); }
        public void Down(int x, int y) { OnMouseDown(new MouseEventArgs(MouseButtons.Left, 1, x, y, 0)); }
        public void Up(int x, int y) { OnMouseUp(new MouseEventArgs(MouseButtons.Left, 1, x, y, 0)); }
        public void Click() { OnClick(EventArgs.Empty); }
        public void Wheel(int delta) { OnMouseWheel(new MouseEventArgs(MouseButtons.None, 0, 10, 10, delta)); }
    }

    public LiveView(string body, string svgAttributes = "width='200' height='200'")
    {
        ManualResetEvent shown = new ManualResetEvent(false);
        ui = new Thread(() =>
        {
            form = new Form { StartPosition = FormStartPosition.Manual, Location = new Point(1000, 760), ClientSize = new Size(Size, Size) };
            View = new PointerView { Dock = DockStyle.Fill };
            form.Controls.Add(View);
            form.Shown += delegate { shown.Set(); };
            Application.Run(form);
        });
        ui.SetApartmentState(ApartmentState.STA);
        ui.IsBackground = true;
        ui.Start();
        Assert.True(shown.WaitOne(10000), "the form did not show");
        Run(() => View.srcXML = "<svg xmlns='http://www.w3.org/2000/svg' " + svgAttributes + ">" + body + "</svg>");
    }

    public T Run<T>(Func<T> f)
    {
        IAsyncResult r = form.BeginInvoke(f);
        Assert.True(r.AsyncWaitHandle.WaitOne(10000), "the UI thread did not answer");
        return (T)form.EndInvoke(r);
    }

    public void Run(Action a) { Run<object>(() => { a(); return null; }); }

    // What the control shows on the screen now.
    public Bitmap Screen()
    {
        return Run(() =>
        {
            Bitmap b = new Bitmap(Size, Size);
            using (Graphics g = Graphics.FromImage(b))
                g.CopyFromScreen(View.PointToScreen(Point.Empty), Point.Empty, new Size(Size, Size));
            return b;
        });
    }

    // First column from the left on row y painted in a red-dominant colour, or -1.
    public static int FirstRed(Bitmap b, int y)
    {
        for (int x = 0; x < b.Width; x++)
        {
            Color c = b.GetPixel(x, y);
            if (c.R > 180 && c.G < 90 && c.B < 90) return x;
        }
        return -1;
    }

    public int FirstRed(int y) { using (Bitmap b = Screen()) return FirstRed(b, y); }

    public Color Pixel(int x, int y) { using (Bitmap b = Screen()) return b.GetPixel(x, y); }

    // Polls until the condition holds or the time is up, and returns the last answer.
    public static bool WaitFor(Func<bool> condition, int milliseconds = 5000)
    {
        DateTime end = DateTime.Now.AddMilliseconds(milliseconds);
        while (!condition())
        {
            if (DateTime.Now > end) return false;
            Thread.Sleep(50);
        }
        return true;
    }

    public void Dispose()
    {
        if (form == null) return;
        try { Run(() => { View.StopAnimation(); form.Close(); }); } catch (Exception) { }
        ui.Join(5000);
    }
}
