/*
 * Checks that SaveAs on a shown control writes the source, a raster image or a standalone program,
 * chosen by the target's extension. WithView writes markup to a temporary file and shows it
 * through LoadTests.OnView. Answering clicks away the modal dialog an action opens, using a timer
 * on the same UI thread; PrintTests reuses both helpers. The exe test then runs the written
 * program under mono and scans screenshots for the drawing's colour.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Windows.Forms;
using SVGVIEW;
using Xunit;

public class ExportTests
{
    /// <summary>
    /// The red square spans 20 to 60 on both axes, so a sample at two fifths of each side falls
    /// inside it.
    /// </summary>
    const string Drawing = "<svg xmlns=\"http://www.w3.org/2000/svg\" width=\"100\" height=\"100\"><rect x='20' y='20' width='40' height='40' fill='red'/></svg>";

    // Shows the drawing in a 100 x 100 window, as the example host does, and hands the control on.
    internal static void WithView(string svg, Action<SVGViewControl> act)
    {
        // A GUID name keeps concurrent runs from sharing a file; the finally deletes it even when
        // act fails.
        string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".svg");
        File.WriteAllText(file, svg);
        try
        {
            LoadTests.OnView(view =>
            {
                view.src = file;
                // Lets pending messages run, so the load and first paint settle before act.
                Application.DoEvents();
                act(view);
            });
        }
        finally { File.Delete(file); }
    }

    [Fact]
    public void SaveAsWritesTheSourceOrTheImageTheExtensionNames()
    {
        string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
        Directory.CreateDirectory(dir);
        WithView(Drawing, view =>
        {
            view.SaveAs(Path.Combine(dir, "a.svg"));
            Assert.Contains("<rect", File.ReadAllText(Path.Combine(dir, "a.svg")));
            // The extension picks the format regardless of case: JPG must give JPEG.
            foreach (var pair in new[] { Tuple.Create("png", ImageFormat.Png), Tuple.Create("bmp", ImageFormat.Bmp), Tuple.Create("JPG", ImageFormat.Jpeg), Tuple.Create("gif", ImageFormat.Gif), Tuple.Create("tif", ImageFormat.Tiff) })
            {
                string path = Path.Combine(dir, "a." + pair.Item1);
                view.SaveAs(path);
                using (Bitmap bmp = new Bitmap(path))
                {
                    Assert.Equal(pair.Item2, bmp.RawFormat);
                    // Two fifths of each side is (40, 40) for a 100 x 100 image, inside the
                    // square; a fraction stays inside it if the export scales the drawing.
                    Color c = bmp.GetPixel(bmp.Width * 2 / 5, bmp.Height * 2 / 5);
                    Assert.True(c.R > 200 && c.G < 60 && c.B < 60, pair.Item1 + " " + c);
                }
            }
            // An extension with no known format writes no file.
            view.SaveAs(Path.Combine(dir, "a.txt"));
            Assert.False(File.Exists(Path.Combine(dir, "a.txt")));
        });
        Directory.Delete(dir, true);
    }

    // Answers the dialog the call opens (the export reports with a message box) and returns its title.
    internal static string Answering(DialogResult answer, Action act)
    {
        string text = null;
        // A Windows Forms timer ticks on this thread's message loop, which keeps running while
        // act's modal dialog is open, so a tick can find and answer that dialog.
        Timer timer = new Timer { Interval = 200 };
        timer.Tick += delegate
        {
            // Only the first modal form is answered: OK clicks its accept button, any other answer
            // its cancel button, and a form with neither is closed. Only the last dialog's title
            // is kept, and it stays null if no dialog opened.
            foreach (Form dialog in Application.OpenForms)
                if (dialog.Modal)
                {
                    text = dialog.Text;
                    IButtonControl button = answer == DialogResult.OK ? dialog.AcceptButton : dialog.CancelButton;
                    if (button != null) button.PerformClick(); else dialog.Close();
                    break;
                }
        };
        timer.Start();
        // Disposing the timer even when act throws keeps it from answering dialogs later.
        try { act(); } finally { timer.Dispose(); }
        return text;
    }

    [Fact]
    public void SaveAsExeWritesAProgramThatShowsTheDrawing()
    {
        string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
        Directory.CreateDirectory(dir);
        string exe = Path.Combine(dir, "drawing.exe");
        // The colour #12ab34 lets the screen scan pick out the program's window; a non-null title
        // shows the export opened a dialog.
        WithView(Drawing.Replace("red", "#12ab34"), view => Assert.NotNull(Answering(DialogResult.OK, () => view.SaveAs(exe))));
        // The written program needs the control library beside it.
        Assert.True(File.Exists(Path.Combine(dir, "SVGViewPlus.dll")));
        ProcessStartInfo start = new ProcessStartInfo("mono", "\"" + exe + "\"") { UseShellExecute = false, WorkingDirectory = dir };
        start.EnvironmentVariables.Remove("MONO_IOMAP"); // as a user starts it: file names as they are
        using (Process program = Process.Start(start))
        {
            bool shown = false;
            Rectangle screen = Screen.PrimaryScreen.Bounds;
            try
            {
                // At most 40 screenshots taken 250 ms apart, about 10 seconds in all, stopping
                // early once the colour is found or the program exits.
                using (Bitmap shot = new Bitmap(screen.Width, screen.Height))
                    for (int tries = 0; tries < 40 && !shown && !program.HasExited; tries++)
                    {
                        System.Threading.Thread.Sleep(250);
                        using (Graphics g = Graphics.FromImage(shot))
                            g.CopyFromScreen(0, 0, 0, 0, screen.Size);
                        // Every fourth pixel both ways, a sixteenth of the screen, with an exact
                        // ARGB match against the drawing's colour.
                        for (int y = 0; y < shot.Height && !shown; y += 4)
                            for (int x = 0; x < shot.Width && !shown; x += 4)
                                shown = shot.GetPixel(x, y).ToArgb() == Color.FromArgb(0x12, 0xab, 0x34).ToArgb();
                    }
                Assert.True(shown);
            }
            finally
            {
                // A program still running is killed so that its folder can be deleted.
                if (!program.HasExited)
                    program.Kill();
            }
        }
        Directory.Delete(dir, true);
    }
}
