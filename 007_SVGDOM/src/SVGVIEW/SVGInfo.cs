using System;
using System.IO;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;
using System.Globalization;

namespace SVGVIEW
{
	/// <summary>
	/// Gets information about an SVG such as width, height, viewbounds, etc.
	/// </summary>
	public class SVGInfo
	{
		/// <summary>
		/// Zero means the root element gave no height or width, or that it was 0; Size treats zero
		/// as missing.
		/// </summary>
		private float _width;
		private float _height;
		private RectangleF _viewBox;

		/// <summary>
		/// Constructor.
		/// </summary>
		public SVGInfo()
		{
			_height	 = 0;
			_width	 = 0; 
			_viewBox = RectangleF.Empty;
		}

		/// <summary>
		/// Gets the size of the image.
		/// </summary>
		public SizeF Size
		{
			get
			{
				SizeF s = SizeF.Empty;

				// A non-empty view box always wins over width and height. When both width and
				// height are zero the result is 0 x 0.
				if (_viewBox.IsEmpty)
				{
					// A missing dimension copies the other one, so width 200 with no height gives
					// 200 x 200.
					if (_height != 0)
						s.Height = _height;
					else
						s.Height = _width;
					if (_width != 0)
						s.Width = _width;
					else if (_height != 0)
						s.Width = _height;
				}
				else
				{
					s = _viewBox.Size;
				}
				return s;
			}
		}

		/// <summary>
		/// Gets information about the SVG file.
		/// </summary>
		/// <param name="fileName">SVG to load.</param>
		/// <returns>SVGInfo object containing information.</returns>
		public static SVGInfo GetInfo(string fileName)
		{
			SVGInfo ret;
			CultureInfo RestoreCulture = Thread.CurrentThread.CurrentCulture;
			string separator = Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator;

			// The decimal separator is forced to a period while the document loads. Numbers read
			// under the current culture would otherwise misread a value such as "12.5".
			if(separator != ".")
			{
				// create a culture based on the current culture
				CultureInfo ci = new CultureInfo(RestoreCulture.Name);

				// set the decimal separator to a . to allow decimal numbers to convert correctly
				ci.NumberFormat.NumberDecimalSeparator = ".";

				// thousands digits are seprated using , e.g. 5,454
				ci.NumberFormat.NumberGroupSeparator = ",";

				// set this new culture on the running thread
				Thread.CurrentThread.CurrentCulture = ci;
			}

			// Everything that can throw sits inside this try, so the finally always puts the
			// original culture back on the thread.
			try
			{
				SVGDOM.SVG SVGObj = new SVGDOM.SVG();
				// The size passed here is only needed to create the document; the reported size
				// comes from the root element.
				SVGDOM.CSVGDocument _doc = SVGObj.CreateSVGDocument(96.0f, 100,100) as SVGDOM.CSVGDocument;
			
				if( _doc == null )
				{
					throw new Exception("Unable to create ISvgDocument");
				}
				if(!File.Exists(fileName))
				{
					throw new Exception("File does not exist " + fileName);
				}

				// Any loader exception becomes one generic exception and the inner error is
				// dropped.
				try
				{
					_doc.Load (fileName); 
				}
				catch
				{
					throw new Exception ("SVGLoad failed, Invalid svg");
				}

				SVGDOM.ISvgSvgElement _SVGRootElement = _doc.rootElement;
				if(_SVGRootElement == null)
				{
					throw new Exception ("SVGRoot is null");
				}

				// The result is created only after the root element is known to be present, so a
				// failed load never returns a partly filled object.
				ret = new SVGInfo();

				// Only the base values are read; the view box is used without any animated value.
				SVGDOM.ISvgAnimatedRect vb = ((SVGDOM.CSVGSVGElement)_doc.rootElement).viewBox;
				if(vb != null)
				{
					ret._viewBox.X		= vb.baseVal.x;
					ret._viewBox.Y		= vb.baseVal.y;
					ret._viewBox.Width	= vb.baseVal.width;
					ret._viewBox.Height	= vb.baseVal.height;
				}
				// These values are the ones the culture switch guards, because lengths parsed
				// during the load depend on the decimal separator.
				if(_doc.rootElement.height != null)
					ret._height = _doc.rootElement.height.baseVal.value;
				if(_doc.rootElement.width != null)
					ret._width  = _doc.rootElement.width.baseVal.value;
			}
			finally
			{
				if(separator != ".")
				{
					// restore the original culture info
					Thread.CurrentThread.CurrentCulture = RestoreCulture;
				}
			}

			return ret;
		}

		/// <summary>
		/// Gets information about the SVG file.
		/// </summary>
		/// <param name="stream">Stream containing the svg.</param>
		/// <returns>SVGInfo object containing information.</returns>
		public static SVGInfo GetInfo(Stream stream)
		{
			SVGInfo ret;
			CultureInfo RestoreCulture = Thread.CurrentThread.CurrentCulture;
			string separator = Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator;

			// Same culture handling as the file overload. The caller owns the stream, and it is
			// neither rewound nor closed here.
			if(separator != ".")
			{
				// create a culture based on the current culture
				CultureInfo ci = new CultureInfo(RestoreCulture.Name);

				// set the decimal separator to a . to allow decimal numbers to convert correctly
				ci.NumberFormat.NumberDecimalSeparator = ".";

				// thousands digits are seprated using , e.g. 5,454
				ci.NumberFormat.NumberGroupSeparator = ",";

				// set this new culture on the running thread
				Thread.CurrentThread.CurrentCulture = ci;
			}

			try
			{
				SVGDOM.SVG SVGObj = new SVGDOM.SVG();
				SVGDOM.CSVGDocument _doc = SVGObj.CreateSVGDocument(96.0f, 100, 100) as SVGDOM.CSVGDocument;
			
				if( _doc == null )
				{
					throw new Exception("Unable to create ISvgDocument");
				}

				try
				{
					_doc.Load (stream); 
				}
				catch
				{
					throw new Exception ("SVGLoad failed, Invalid svg");
				}

				SVGDOM.ISvgSvgElement _SVGRootElement = _doc.rootElement;
				if(_SVGRootElement == null)
				{
					throw new Exception ("SVGRoot is null");
				}

				ret = new SVGInfo();

				SVGDOM.ISvgAnimatedRect vb = ((SVGDOM.CSVGSVGElement)_doc.rootElement).viewBox;
				if(vb != null)
				{
					ret._viewBox.X		= vb.baseVal.x;
					ret._viewBox.Y		= vb.baseVal.y;
					ret._viewBox.Width	= vb.baseVal.width;
					ret._viewBox.Height	= vb.baseVal.height;
				}
				if(_doc.rootElement.height != null)
					ret._height = _doc.rootElement.height.baseVal.value;
				if(_doc.rootElement.width != null)
					ret._width  = _doc.rootElement.width.baseVal.value;
			}
			finally
			{
				if(separator != ".")
				{
					// restore the original culture info
					Thread.CurrentThread.CurrentCulture = RestoreCulture;
				}
			}

			return ret;
		}
	}
}
