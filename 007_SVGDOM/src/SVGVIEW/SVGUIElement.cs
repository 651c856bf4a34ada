/*
 * Loads an SVG document from a file or stream, renders it once into a cached ARGB bitmap, and
 * paints that bitmap onto a GDI+ surface. Load captures the thread's current culture, switches it
 * to one with a "." decimal separator while parsing, and restores it in a finally block; Paint
 * does the same around rendering. Changing Width, Height or ForceFit discards the cached bitmap
 * and updates the root viewport, so the next Paint renders again at the new size. Paint draws
 * nothing until a Load call has completed without throwing.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Threading;
using System.IO;
namespace SVGVIEW
{
	/// <summary>
	/// Summary description for SVGUIElement.
	/// </summary>
	public class SVGUIElement : System.IDisposable 
	{
		/// <summary>
		/// Created by Load and null before it; ViewBox and rendering both dereference it.
		/// </summary>
		private SVGDOM.CSVGDocument			   _SVGDoc;
		private SVGDOM.ISvgSvgElement		   _SVGRootElement;
		/// <summary>
		/// Culture and decimal separator captured at the latest Load, used to decide whether to
		/// switch cultures and what to restore.
		/// </summary>
		private System.Globalization.CultureInfo _cultureInfo;
		private string _defaultDecimalString;

		private int  _width;
		private int  _height;
		private bool _ForceFit;
			 
		// Cache of the SVG document image. We cache the image
		// because it's faster to paint it with GDI when the
		// underlying buffer changes, rather than running the 
		// renderer every time.
		internal Bitmap _canvas;
		/// <summary>
		/// Dots per inch applied to the bitmap with SetResolution; it does not change the bitmap's
		/// pixel size, which stays Width by Height.
		/// </summary>
		private int _resolution;
		/// <summary>
		/// Set only at the end of a Load that did not throw; Paint returns early while it is false.
		/// </summary>
		private bool _loaded;

		#region Public members
		// Standard size and position members
		public int Width 
		{
			get{return _width;}
			set 
			{ 
				// Only a real change triggers OnResize, so assigning the same size keeps the
				// cached bitmap.
				if (_width != value)
				{
				  _width = value;
				  OnResize(EventArgs.Empty);
				}
			}
		}
		public int Height 
		{
			get{return _height;}
			set {
				if (_height != value)
				{
					_height = value;
					OnResize(EventArgs.Empty);
				}
			}
		}
		public bool ForceFit
		{
			get{return _ForceFit;}
			set 
			{ 
				if (_ForceFit != value)
				{
					_ForceFit = value;
					OnResize(EventArgs.Empty);
				}
			}
		}

		// SVG viewbox info
		public RectangleF ViewBox
		{
			get{
                // Only valid after a successful Load, since _SVGDoc is null before then.
                SVGDOM.ISvgAnimatedRect rect = ((SVGDOM.CSVGSVGElement)_SVGDoc.rootElement).viewBox;
				RectangleF retRect = new RectangleF(rect.baseVal.x,rect.baseVal.y, 
					rect.baseVal.width, rect.baseVal.height);
				return retRect;
			}
		}
		#endregion

		#region Constructors
        public SVGUIElement()
		{
			// No SVG has been loaded yet...
            _loaded = false;
		}
		#endregion

		#region Methods
		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}
		protected void Dispose(bool disposing)
		{
            if (_SVGDoc != null)
            {
                _SVGDoc.Dispose();
            }
		}

		/// <summary>
		/// load the svg file and realize the UI...
		/// </summary>
		/// <param name="fileName"></param>
		/// <param name="resolution">backgroud drawing resolution, useful if you plan to print the drawing with a bigger size</param>
		public bool  Load(string fileName, int width, int height, int resolution)
        {
			_defaultDecimalString = Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator;
			_cultureInfo = Thread.CurrentThread.CurrentCulture;
			_resolution = resolution;
			// Assigns the fields directly rather than through the properties, so OnResize is not
			// triggered; the cache is cleared explicitly on the next line instead.
			_width  = width;
			_height = height;
			ResetBitmapCache();
			// Parsing runs under a "." decimal culture so numbers such as "1.5" read correctly on
			// comma-decimal systems; the finally block restores the captured culture even when
			// loading throws.
			SetUICultureToDecimal();
			try
			{

            SVGDOM.SVG SVGlib = new SVGDOM.SVG();
            // The document is created at a fixed 96 dpi; the resolution argument only affects the
            // cached bitmap.
            _SVGDoc = SVGlib.CreateSVGDocument(96f,width,height) as SVGDOM.CSVGDocument;
            if (_SVGDoc == null)
            {
                throw new Exception("Unable to create SVGDocument");
            }
            if (!File.Exists(fileName))
            {
                throw new Exception("File does not exist " + fileName);
            }

            // Any error raised while parsing is replaced by one generic exception, so the
            // underlying cause does not reach the caller.
            try
            {
                using (Stream stream = File.OpenRead(fileName))
                {
                    _SVGDoc.Load(stream);
                }
            }
            catch
            {
                throw new Exception("SVGLoad failed, Inavalid svg");
            }

            _SVGRootElement = _SVGDoc.rootElement;
            if (_SVGRootElement == null)
            {
                throw new Exception("SVGRoot is null");
            }

            // The viewport is set up with a forced redraw before the document-loaded notification
            // is raised.
            LoadSVGViewElements(true);
			_SVGDoc.FireDocumentLoaded();
		 
            
            DrawSVG _SVGDraw = new DrawSVG();
            Control name = new Control();
            name.Width = width;
            name.Height = height;
            _SVGDraw._SVGControl = name;

			}
			finally
			{
				SetUICultureToDefault();
			}
			// Reached only when no exception escaped the try block.
			_loaded = true;
            return true;
        }

		/// <summary>
		/// load the svg file and realize the UI...
		/// </summary>
		/// <param name="stream"></param>
		/// <param name="resolution">backgroud drawing resolution, useful if you plan to print the drawing with a bigger size</param>
		public bool  Load(Stream stream, int width, int height, int resolution)
		{
			_defaultDecimalString = Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator;
			_cultureInfo = Thread.CurrentThread.CurrentCulture;
			_resolution = resolution;
			_width  = width;
			_height = height;
			ResetBitmapCache();
			SetUICultureToDecimal();
			try
			{

            SVGDOM.SVG SVGlib = new SVGDOM.SVG();
            _SVGDoc = SVGlib.CreateSVGDocument(96f,width,height) as SVGDOM.CSVGDocument;
            if (_SVGDoc == null)
            {
                throw new Exception("Unable to create SVGDocument");
            }

            try
            {
                // The stream is read but not closed here; the caller keeps ownership of it.
                _SVGDoc.Load(stream);
            }
            catch
            {
                throw new Exception("SVGLoad failed, Inavalid svg");
            }

            _SVGRootElement = _SVGDoc.rootElement;
            if (_SVGRootElement == null)
            {
                throw new Exception("SVGRoot is null");
            }

            LoadSVGViewElements(true);
			_SVGDoc.FireDocumentLoaded();
		 
            
            DrawSVG _SVGDraw = new DrawSVG();
            Control name = new Control();
            name.Width = width;
            name.Height = height;
            _SVGDraw._SVGControl = name;

			}
			finally
			{
				SetUICultureToDefault();
			}
			_loaded = true;
            return true;
        }
		private bool LoadSVGViewElements(bool bForceRedraw)
		{
			if (_SVGDoc == null)
				return false;

            // Returns false when no document is loaded, which makes a resize before Load harmless
            // apart from clearing the cache.
            _SVGRootElement = _SVGDoc.rootElement as SVGDOM.CSVGSVGElement;
			if (_SVGRootElement == null)
				return false;
			
			// Setup the viewport for the SVG Image
			_SVGRootElement.viewport.x     = 0;
			_SVGRootElement.viewport.y     = 0;
			_SVGRootElement.viewport.width = Width;
			_SVGRootElement.viewport.height= Height;
			// Only Load passes true; resizes update the viewport without forcing a redraw.
			if (bForceRedraw)
				_SVGRootElement.forceRedraw();

			// Setup the root Animated values
			_SVGRootElement.width.animVal.value = Width;
			_SVGRootElement.height.animVal.value= Height;
			return true;
		}

		/// <summary>
		/// paint the svg file with GDI+
		/// </summary>
		/// <param name="g"></param>
		public void Paint(Graphics g)
		{
			if (!_loaded)
				return;
			SetUICultureToDecimal();
			// Getting the cache may render the document, so the decimal culture is switched on
			// first.
			Bitmap offscreen = GetBitmapCache();
			try
			{
				if (offscreen != null)
                    g.DrawImage(offscreen, 0, 0, Width, Height);
			}
			catch (Exception)
			{
			}
			SetUICultureToDefault();
		}
		protected virtual void OnResize(EventArgs e)
		{
			// Dropping the bitmap makes the next GetBitmapCache render again at the new size.
			ResetBitmapCache();
			
			LoadSVGViewElements(false);
		}
		/// <summary>
		/// Method to perform double buffering to cache bitmap
		/// </summary>
		/// <returns></returns>
		public Bitmap GetBitmapCache1()
		{
			if(_canvas == null && Width!=0 && Height!=0)
            {
                try
                {
                    _canvas = new Bitmap (Width, Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb);
                    _canvas.SetResolution(_resolution, _resolution);
                    Graphics g = Graphics.FromImage(_canvas);
                    g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
                    g.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighQuality;
                    ((SVGDOM.CSVGSVGElement)_SVGDoc.rootElement).OnDraw(g);
                    g.Dispose();
                }
                catch (Exception)
                {
                }
            }
		    return _canvas;
        }
        public Bitmap GetBitmapCache()
        {
            // Renders lazily on first request after a reset; a zero Width or Height leaves _canvas
            // null, which Paint checks for before drawing.
            if (_canvas == null && Width != 0 && Height != 0)
            {
                // Exceptions during rendering are caught, so the method returns whatever _canvas
                // holds at that point.
                try
                {
                    _canvas = new Bitmap(Width, Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb);
                    _canvas.SetResolution(_resolution,_resolution);
                    Graphics surface = Graphics.FromImage(_canvas);
                    surface.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
                    surface.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighQuality;
                     GdiRenderer _GDIRenderer = new GdiRenderer();
                    _GDIRenderer.Graphics = surface;
                    SVGDOM.SvgWindow _SVGWindow = new SVGDOM.SvgWindow(Width, Height);
                    _SVGWindow.Renderer = _GDIRenderer;
                    // The document's ForceFit is copied from this element just before rendering,
                    // so the latest property value takes effect.
                    _SVGDoc.ForceFit = ForceFit;
                    _GDIRenderer.Render(_SVGDoc);
                    surface.Dispose();
                }
                catch (Exception)
                {
                }
            }
            return _canvas;
        }
		 
		
		/// <summary>
		/// Disposes the old bitmap before clearing the reference so its GDI+ resources are released
		/// at once.
		/// </summary>
		private void ResetBitmapCache()
		{
            if (_canvas != null)
				_canvas.Dispose();
            _canvas = null;
		}

		private void SetUICultureToDecimal()
		{
			// For example, with a culture whose decimal separator is ",", a copy of that culture
			// is made with "." as decimal and "," as group separator; cultures already using "."
			// are left untouched.
			if (_defaultDecimalString != ".")
			{
				System.Globalization.CultureInfo new_culture = new System.Globalization.CultureInfo(_cultureInfo.Name);
				new_culture.NumberFormat.NumberDecimalSeparator =".";
				new_culture.NumberFormat.NumberGroupSeparator = ",";
				Thread.CurrentThread.CurrentCulture = new_culture;
			}
		}

		private void SetUICultureToDefault()
		{
			if (_defaultDecimalString != ".")
			{
				// Restores the exact culture object captured at Load, undoing the switch made in
				// SetUICultureToDecimal.
				Thread.CurrentThread.CurrentCulture = _cultureInfo;
			}
		}
		#endregion
	}
}
