// SVGViewExample: shows an SVG file in an SVGViewControl, or renders it to a PNG.
//   SVGViewExample file.svg           shows the file in a window
//   SVGViewExample file.svg out.png   renders it with SVGServerSide and prints its size
//   SVGViewExample http://host/x.svg  shows a URL; SVGViewExample - shows the SVG text read from stdin
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Windows.Forms;
using SVGVIEW;

static class Program
{
    [STAThread]
    static int Main(string[] args)
    {
        if (args.Length == 0)
        {
            Console.Error.WriteLine("usage: SVGViewExample file.svg [out.png]");
            return 1;
        }
        string file = args[0] == "-" || args[0].Contains("://") ? args[0] : Path.GetFullPath(args[0]);
        if (args.Length > 1)
        {
            SizeF size = SVGInfo.GetInfo(file).Size;
            int width = Math.Max(1, (int)Math.Ceiling(size.Width));
            int height = Math.Max(1, (int)Math.Ceiling(size.Height));
            using (FileStream png = File.Create(args[1]))
                new SVGServerSide().SaveAs(png, file, width, height, 96, ImageFormat.Png, PixelFormat.Format32bppArgb);
            Console.WriteLine("{0}: {1} x {2}", args[0], size.Width, size.Height);
            return 0;
        }
        Form form = new Form { Text = args[0], ClientSize = new Size(640, 480) };
        SVGViewControl view = new SVGViewControl { Dock = DockStyle.Fill };
        form.Controls.Add(view);
        view.SetData += ob => Console.WriteLine("SetData: " + ob);
        string text = file == "-" ? Console.In.ReadToEnd() : null;
        form.Shown += delegate { if (text != null) view.srcXML = text; else view.src = file; };
        Application.Run(form);
        return 0;
    }
}
