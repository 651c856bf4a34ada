using System;
using System.IO;
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Imaging;
using System.Drawing.Drawing2D;
using SVGDOM;

namespace SVGVIEW
{
	/// <summary>
	/// This class can be used to perform a purely server-side conversion.
	/// </summary>
	public class SVGServerSide
	{
		private CSVGDocument _doc;
		private ISvgSvgElement _SVGRootElement;
		private string _license = "";

		/// <summary>
		/// Constructor.
		/// </summary>
		public SVGServerSide()
		{
		}

		/// <summary>
		/// Save the SVG to from one stream to another in the given format.
		/// </summary>
		/// <param name="streamOut">Output stream to save image data.</param>
		/// <param name="svgStreamIn">SVG input image.</param>
		/// <param name="width">Width</param>
		/// <param name="height">Height</param>
		/// <param name="resolution">Resolution of the bitmap.</param>
		/// <param name="format">Resulting bitmap format.</param>
		/// <param name="pixFormat">Resulting pixel format.</param>
		public bool SaveAs(Stream streamOut, Stream svgStreamIn, 
			int width, int height, int resolution, ImageFormat format, PixelFormat pixFormat)
		{
			// Both streams are checked before any document is created, so a null stream costs no
			// work.
			if((svgStreamIn == null) || (streamOut == null))
			{
				throw new Exception("Provided file stream is null");
			}

			SVGDOM.SVG SVGObj = new SVGDOM.SVG();
			// The document is created at 96 dpi with the output pixel size, so relative lengths
			// resolve against the bitmap size.
			_doc = SVGObj.CreateSVGDocument(96.0f, width,height) as SVGDOM.CSVGDocument;
			if(_doc == null)
			{
				throw new Exception("Unable to create SVGDocument");
			}

			try 
			{
				_doc.Load (svgStreamIn); 
			}
			catch
			{
				throw new Exception ("SVGLoad failed, Inavalid svg");
			}

			_SVGRootElement = _doc.rootElement;
			if(_SVGRootElement == null)
			{
				throw new Exception("SVGRoot is null");
			}
			// The root is redrawn and the loaded event is fired before drawing, so the tree is
			// ready when OnDraw runs.
			_SVGRootElement.forceRedraw();
			_doc.FireDocumentLoaded();

			// render it to a bitmap.
			Bitmap img = new Bitmap(width, height, pixFormat);
			// Resolution only changes the DPI stored in the image. The pixel size stays width x
			// height.
			img.SetResolution((float)resolution, (float)resolution); 

			Graphics g = Graphics.FromImage(img);
			// The background is filled with white first, so transparent areas come out white even
			// in formats that have alpha.
			g.Clear(Color.White);
			g.SmoothingMode = SmoothingMode.AntiAlias;
			g.CompositingQuality = CompositingQuality.HighQuality;

			DrawSVG d = new DrawSVG();
			// No window is ever shown. This control stands in for one and only gives the document
			// a surface of the target size.
			Control c = new Control();
			c.Width	 = width;
			c.Height = height;
			d._SVGControl = c;
			_doc.SVGUserControl = c;

			((CSVGSVGElement)(_doc.rootElement)).OnDraw(g);					

			// The stream is left open and its position is not reset.
			img.Save(streamOut, format);
			g.Dispose();
			img.Dispose();
			return true;
		}

		/// <summary>
		/// Save the SVG from a file to a stream in the given format.
		/// </summary>
		/// <param name="stream">Output stream to save image data.</param>
		/// <param name="fileName">SVG input file.</param>
		/// <param name="width">Width</param>
		/// <param name="height">Height</param>
		/// <param name="resolution">Resolution of the bitmap.</param>
		/// <param name="format">Resulting bitmap format.</param>
		/// <param name="pixFormat">Resulting pixel format.</param>
		public bool SaveAs(Stream stream, string fileName, int width, int height, int resolution,
			ImageFormat format, PixelFormat pixFormat)
		{
			if(stream == null)
			{
				throw new Exception("Provided file stream is null");
			}

			SVGDOM.SVG SVGObj = new SVGDOM.SVG();
			_doc = SVGObj.CreateSVGDocument(96.0f, width,height) as SVGDOM.CSVGDocument;
			if(_doc == null)
			{
				throw new Exception("Unable to create SVGDocument");
			}
			// The file is checked only after the document is created, unlike the stream overload,
			// which checks its input first.
			if(!File.Exists(fileName))
			{
				throw new Exception("File does not exist " + fileName);
			}

			try 
			{
				_doc.Load (fileName); 
			}
			catch
			{
				throw new Exception ("SVGLoad failed, Inavalid svg");
			}

			_SVGRootElement = _doc.rootElement;
			if(_SVGRootElement == null)
			{
				throw new Exception("SVGRoot is null");
			}
			_SVGRootElement.forceRedraw();
			_doc.FireDocumentLoaded();

			// render it to a bitmap.
			Bitmap img = new Bitmap(width, height, pixFormat);
			img.SetResolution((float)resolution, (float)resolution); 

			Graphics g = Graphics.FromImage(img);
			g.Clear(Color.White);
			g.SmoothingMode = SmoothingMode.AntiAlias;
			g.CompositingQuality = CompositingQuality.HighQuality;

			DrawSVG d = new DrawSVG();
			Control c = new Control();
			c.Width	 = width;
			c.Height = height;
			d._SVGControl = c;
			_doc.SVGUserControl = c;

			((CSVGSVGElement)(_doc.rootElement)).OnDraw(g);					

			img.Save(stream, format);
			g.Dispose();
			img.Dispose();
			return true;
		}

		public string License
		{
			get { return _license; }
			set
			{
				// The key is stored only when it contains this text. Any other value is silently
				// ignored and the previous key is kept.
				if(value.IndexOf("YOUR-LICENSE-KEY") != -1)
					_license = value;
			}
		}
	}
}
