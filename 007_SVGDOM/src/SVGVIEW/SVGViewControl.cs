/*
 * A Windows Forms control that loads an SVG document from a URL or an XML string and draws it on a
 * background thread into an off-screen bitmap, which it then copies to the screen. Mouse input is
 * mapped into SVG coordinates and passed to the document controller. LoadSVGDocument builds the
 * document. LoadSVGViewElements then binds the root element, records the starting view box and
 * starts the render thread. That thread and the UI thread share mutexPaint, the document's dirty
 * element list and the root element's view box. Zoom, pan, print, save and page selection all work
 * by changing the view box or the page reference and marking the root dirty, so the render loop
 * repaints.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Xml;
using System.Threading;
using System.Globalization;
using System.IO;
using System.Collections;
using System.Drawing.Drawing2D;
using System.Drawing.Printing;
using System.Diagnostics;
using System.Security;
using System.Security.Permissions;
using System.Security.Policy;
using SVGDOM;
using SVGDOM.Internal;
using SVGDOM.Extended;

namespace SVGVIEW
{
	/// <summary>
	/// Hosts one document at a time; every load replaces the document, the root element, the render
	/// thread and the on-screen Graphics together.
	/// </summary>
	public class SVGViewControl : System.Windows.Forms.UserControl, IDisposable, ISvgWindow
	{

		#region Class Data Members

		/// <summary>
		/// These public rendering settings are copied onto the canvas Graphics when the render
		/// thread starts, and onto the print Graphics and save bitmaps each time those are made.
		/// Changing a field later only affects Graphics objects created after the change.
		/// </summary>
		public System.Drawing.Drawing2D.CompositingQuality CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighSpeed;

		/// <summary>
		/// This field has no initializer, so it holds the enum's zero value, SourceOver, until a
		/// host sets it.
		/// </summary>
		public System.Drawing.Drawing2D.CompositingMode CompositingMode;

		public System.Drawing.Drawing2D.InterpolationMode InterpolationMode= System.Drawing.Drawing2D.InterpolationMode.Bilinear;

		public System.Drawing.Drawing2D.PixelOffsetMode PixelOffsetMode= System.Drawing.Drawing2D.PixelOffsetMode.None;

      public System.Drawing.Drawing2D.SmoothingMode SmoothingMode= System.Drawing.Drawing2D.SmoothingMode.HighQuality;

		public System.Drawing.Text.TextRenderingHint TextRenderingHint= System.Drawing.Text.TextRenderingHint.ClearTypeGridFit;

      /// <summary>
      /// Width in pixels of the band along each edge of the control; hovering inside it makes
      /// GetScrollRegion report a pan direction.
      /// </summary>
      private float _scrollBoxWidth = 15;

      /// <summary>
      /// Factory used by LoadSVGDocument to create each new document; its SVGUserControl is pointed
      /// back at this control on every load.
      /// </summary>
      private SVGDOM.SVG svg;

      /// <summary>
      /// Drag rectangle corners in client pixels. MouseDown sets both, with the end one pixel past
      /// the last saved position so the box is never empty. MouseMove updates the end, the render
      /// loop draws the box, and MouseUp converts both corners into a zoom.
      /// </summary>
      private SVGDOM.MouseEventArgsF _startdragMouseEventArgs = null;
      private SVGDOM.MouseEventArgsF _enddragMouseEventArgs = null;


      //Graphics used for drawing
      //
      private System.Windows.Forms.Timer timer;
      internal bool _bIsLicensed;
      private string _license = "";
      /// <summary>
      /// Off-screen bitmap that the render thread paints each frame into; it matches the control's
      /// size, or is 800x600 when either side exceeds 3000 pixels.
      /// </summary>
      internal Bitmap			_canvas1 = null;
      internal Bitmap			_canvas2 = null;
      /// <summary>
      /// Graphics for the control's screen surface. It is recreated by LoadSVGDocument and again by
      /// the render thread at start-up, and each disposes the previous one first.
      /// </summary>
      internal System.Drawing.Graphics _g;
      /// <summary>
      /// Thread culture captured at load time so SetUICultureToDefault can restore it after parsing
      /// with a "." decimal separator.
      /// </summary>
      private CultureInfo  _cultureInfo;
      private string   _defaultDecimalString;
      private SVGDOM.CSVGDocument	_SVGDoc;
      /// <summary>
      /// Same object as _SVGRootElement, seen through its controller interface; the mouse handlers
      /// send converted SVG-coordinate events through it.
      /// </summary>
      private SVGDOM.Internal.SVGDocumentController _SVGDocumentController;
      internal SVGDOM.CSVGSVGElement	_SVGRootElement;
      private string   _xslTransform;

      /// <summary>
      /// Advances animation elements each render pass; LoadSVGViewElements points its _SVGControl
      /// back at this control.
      /// </summary>
      private DrawSVG _drawSVG = new DrawSVG();
      /// <summary>
      /// Serializes the render thread's canvas painting and screen copy with its own setup and with
      /// NodeAt's hit testing. The idle wait releases it every 50 ms so other callers can get in.
      /// </summary>
      private Mutex mutexPaint = new Mutex();
		/// <summary>
		/// Last URL and last XML text loaded; OriginalView reloads from whichever is non-empty.
		/// </summary>
		private string   _SRC;
		private string   _SRCXML;

      /// <summary>
      /// Render loop thread running InternalAnimate1; a new one is created on every
      /// LoadSVGViewElements call.
      /// </summary>
      public Thread AnimateThread1;

      /// <summary>
      /// Loop condition of the render thread; StopAnimation clears it so the loop ends on its next
      /// check.
      /// </summary>
      private bool _bAnimating;
      /// <summary>
      /// Set once the mouse moves with the left button held and zoom allowed. While it is set, the
      /// render loop skips repainting and draws the rubber band over the last frame.
      /// </summary>
      private bool _bDraggingMouse;
      /// <summary>
      /// True from a zoom-enabled left MouseDown until MouseUp; while true, the render loop avoids
      /// its idle wait and repaints every pass.
      /// </summary>
      private bool _bMouseDown;
      private bool _SuspendMouseEvents;
      private string _lastErrorDesc;
      /// <summary>
      /// Stack of previous view boxes as RectangleF values: ZoomIn pushes, ZoomOut pops, and
      /// loading or choosing Original View clears it.
      /// </summary>
      private System.Collections.ArrayList _zoomRectangles = new System.Collections.ArrayList();

      private bool _EnableDotNetScript = true;
      private bool _EnableJScriptScript = true;
      private Graphics gmem1 = null;
      private Graphics gmem2 = null;
      /// <summary>
      /// Mouse position recorded by the previous 500 ms timer tick; when it equals the latest
      /// position, the pointer has rested and a hover event is sent.
      /// </summary>
      private SVGDOM.MouseEventArgsF _hoverMouseEventArgs = new SVGDOM.MouseEventArgsF(MouseButtons.Left, 0, 0, 0, 0);
      private bool _IsInternetExplorer;
       /// <summary>
       /// Security and proxy settings are copied onto each new document in LoadSVGDocument and
       /// pushed to the current one by their property setters.
       /// </summary>
       internal long _SecurityLevel;
       internal string  _proxyUrl = "";
       internal string  _proxyUserName = "";
       internal string  _proxyPassword = "";
      private System.Exception _lastError;
      private System.Threading.ThreadPriority _AnimateThreadPriority = System.Threading.ThreadPriority.BelowNormal;
      /// <summary>
      /// In the shown code only zero versus non-zero matters: zero stops the idle branch of the
      /// render loop from repainting, so only dirty frames are drawn.
      /// </summary>
      internal int   _RefreshRate = 10000;

      /// <summary>
      /// Latest client-pixel mouse position from MouseMove. Click, double-click, hover and edge-pan
      /// detection all read it, because their event arguments carry no position.
      /// </summary>
      private SVGDOM.MouseEventArgsF _savedMouseEventArgs = new SVGDOM.MouseEventArgsF(MouseButtons.Left, 0, 0, 0, 0);

      private MenuItem	menuOriginalView;
		private MenuItem	menuViewSource;
		private MenuItem	mnuOrigionalView;
		private MenuItem	mnuZoomOut;
		private System.Windows.Forms.Timer scrollTimer;
		/// <summary>
		/// -1 means not yet captured. The first load records the control's size here and passes it
		/// to CreateSVGDocument; SizeChanged resets both values to -1.
		/// </summary>
		private int _origionalHeight = -1;
		/// <summary>
		/// View box recorded when the root element is bound; "Original View" and zooming out past
		/// an empty stack return to it.
		/// </summary>
		private float _origionalViewBoxHeight;
		private float _origionalViewBoxWidth;
		private float _origionalViewBoxX;
		private float _origionalViewBoxY;
		private int _origionalWidth = -1;
		/// <summary>
		/// Page scale applied to the canvas Graphics at the start of every render pass.
		/// </summary>
		private float _PageScale = 1.0f;
		/// <summary>
		/// First pageSet element of the document, or null; the Page setter does nothing while this
		/// is null.
		/// </summary>
		internal SVGDOM.CSVGPageSetElement _pageSet;
		public int PageCount = 1;
		/// <summary>
		/// Last rubber band drawn; the render loop redraws only when the drag size differs from
		/// this, which avoids redrawing an unchanged box every pass.
		/// </summary>
		private RectangleF _lastDragBox = new RectangleF(0,0,1,1);
      /// <summary>
      /// Compiler parameters handed to every document created by LoadSVGDocument.
      /// </summary>
      public System.CodeDom.Compiler.CompilerParameters	compileParmeters;
      private System.Windows.Forms.ContextMenu contextMenu;

      /// <summary>
      /// True while PrintPage temporarily resizes the control to the page, so SizeChanged does not
      /// restart rendering in the middle of a print.
      /// </summary>
      private bool _bPrinting;
		/// <summary>
		/// StartPrint and EndPrint receive the printer Graphics just before and after the document
		/// is painted on it; Zoom receives each new view box.
		/// </summary>
		public event PrintEventHandler EndPrint;
		public event SetUserDataEventHandler SetData;
		public event SRCChangedEventHandler SRCChanged;
		public event SRCChangingEventHandler SRCChanging;
		public event SRCChangedEventHandler SRCXMLChanged;
		public event SRCXMLChangingEventHandler SRCXMLChanging;
		public event PrintEventHandler StartPrint;
		public event ZoomEventHandler Zoom;
		private System.ComponentModel.IContainer components;

      /// <summary>
      /// Backing flags for DisableZoom, DisableMouseWheel and DisablePan, checked by the mouse and
      /// wheel handlers.
      /// </summary>
      internal bool _DisableZoom = false;
      internal bool _DisableMouseWheel = false;
      internal bool _DisablePan = false;

#endregion

#region Constructors

		/// <summary>
		/// Sets up the designer parts, then starts with empty sources, so nothing loads until src
		/// or srcXML is assigned. The edge-pan timer stays off until MouseMove finds the pointer in
		/// an edge band.
		/// </summary>
		public SVGViewControl()
		{
			InitializeComponent();
			_SuspendMouseEvents = false;
			_SRC = "";
			_SRCXML = "";
			_xslTransform = "";
         this.svg = new SVGDOM.SVG();
         this.scrollTimer.Enabled = false;
		}
   
#endregion

		/// <summary>
		/// Shows a modal message box, blocking the calling thread until it is dismissed.
		/// </summary>
		public void alert(string message)
		{
            MessageBox.Show(message);
		}

		/// <summary>
		/// ThreadState is a flags value, so the mask catches a suspended thread even when it is
		/// also sleeping or waiting; Thread.Resume throws on a thread that is not suspended, hence
		/// the test.
		/// </summary>
		public void AnimateResume()
		{
         if (AnimateThread1 != null && (AnimateThread1.ThreadState & (System.Threading.ThreadState.Suspended | System.Threading.ThreadState.SuspendRequested)) != 0)
         {
            AnimateThread1.Resume();
         }
		}

      /// <summary>
      /// Checks only for null, so the thread's state when this is called is left to the caller.
      /// </summary>
      public void AnimateSuspend()
		{
         if (AnimateThread1 != null)
         {
            AnimateThread1.Suspend();
         }
		}

		//Convert Viewport coordinates in SVG coordinates
		public System.Drawing.PointF ClientToSvg(Point viewportCoordinates)
		{
			return ClientToSVG(viewportCoordinates.X, viewportCoordinates.Y);
		}

		/// <summary>
		/// Only the position is converted; button, click count and wheel delta are copied
		/// unchanged.
		/// </summary>
		private MouseEventArgsF ClientToSVG(MouseEventArgsF args)
		{
			PointF point = ClientToSVG(args.X, args.Y);
			return new MouseEventArgsF(args.Button, args.Clicks, point.X, point.Y, args.Delta);
		}

		/// <summary>
		/// Uses the smaller of the height and width ratios as one uniform scale, so the whole view
		/// box fits the control. The point is divided by that scale and shifted by the view box
		/// origin, then currentScale and currentTranslate are undone. Example: a 400x200 control
		/// with view box 0 0 100 100 gives ScaleY 2 and ScaleX 4, so 2 is used; client (50,20) maps
		/// to (25,10) at scale 1 with no translation.
		/// </summary>
		private PointF ClientToSVG(float X, float Y)
		{
			float X1 = 0;
			float Y1 = 0;
			// With no root element every point maps to (0,0).
			if (_SVGRootElement == null)
				return new PointF();

			float ScaleY = Height / _SVGRootElement.viewBox.animVal.height;
			float ScaleX = Width / _SVGRootElement.viewBox.animVal.width;

			if (ScaleY < ScaleX)
			{
				X1 = X / ScaleY + _SVGRootElement.viewBox.animVal.x;
				Y1 = Y / ScaleY + _SVGRootElement.viewBox.animVal.y;
			}
			else
			{
				X1 = (X / ScaleX + _SVGRootElement.viewBox.animVal.x);
				Y1 = (Y / ScaleX + _SVGRootElement.viewBox.animVal.y);
			}

			X1 /= _SVGRootElement.currentScale;
			Y1 /= _SVGRootElement.currentScale;

			X1 -= _SVGRootElement.currentTranslate.x;
         return new PointF(X1, Y1 - _SVGRootElement.currentTranslate.y);
		}

		/// <summary>
		/// The render thread is stopped before the timers and menu are disposed, so the loop is not
		/// left drawing onto a disposed control; the document is disposed whether or not disposing
		/// is true.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				StopAnimation();
				if(components != null)
				{
					components.Dispose();
				}
			}
			if (_SVGDoc != null)
			{
				_SVGDoc.Dispose();
			}
		   base.Dispose( disposing );
		}

		/// <summary>
		/// Subscribed in LoadSVGDocument: any content change wakes the render thread if it is
		/// suspended.
		/// </summary>
		private void DocumentContentChanged(System.Xml.XmlNode node)
		{
         ResumeAnimation();
		}

		/// <summary>
		/// Paints the message and stack trace straight onto the control, prefixed with "URL not
		/// found." for 404 responses or missing files. It then drops the document and root element,
		/// so the mouse handlers, painting and timers see null afterwards and do nothing.
		/// </summary>
		private void DumpException(System.Exception error)
		{
			String s = error.Message;

         if (s.IndexOf("(404)") != -1)
         {
            s = "URL not found.\n\n" + s;
         }
         else if (s.IndexOf("Could not find file") != -1)
         {
            s = "URL not found.\n\n" + s;
         }
         s += "\n\n" + error.StackTrace;
         Graphics g = this.CreateGraphics();

         g.FillRectangle(Brushes.White, 0, 0, this.Width, this.Height);
         g.DrawString(s, new Font("Arial", 10), Brushes.Black, 20, 20);
			_SVGDoc = null;
			_SVGRootElement = null;
		}

		/// <summary>
		/// Starts from one page with no pageSet. If the first pageSet element casts to the page-set
		/// type, its page descendants are counted and page 0 is selected through the Page setter,
		/// which points the pageSet's reference at that page. A pageSet with no pages leaves
		/// PageCount at 0.
		/// </summary>
		private void EstablishPages()
		{
			PageCount = 1;
			_pageSet = null;
			if (_SVGDoc != null)
			{
            XmlNodeList NodeList = _SVGDoc.GetElementsByTagName("pageSet");
				if (NodeList.Count > 0)
				{
               _pageSet = NodeList[0] as SVGDOM.CSVGPageSetElement;
					if (_pageSet != null)
					{
						NodeList = _pageSet.GetElementsByTagName("page");
						PageCount = NodeList.Count;

						Page = 0;
					}
				}
			}
		}

      /// <summary>
      /// For a group, returns the union of its locatable children's control rectangles, recursing
      /// through nested groups; any other element goes straight to GetElementPosition. A group with
      /// no locatable children gives RectangleF.Empty.
      /// </summary>
      public RectangleF GetElementControlPosition(SVGDOM.ISvgElement element)
      {
         RectangleF retVal = RectangleF.Empty;
         SVGDOM.CSVGGElement gelement = element as SVGDOM.CSVGGElement;
         if (gelement == null)
         {
            return GetElementPosition(element);
         }
         foreach (XmlNode child in gelement)
         {
            SVGDOM.CSVGLocatableObject locElement = child as SVGDOM.CSVGLocatableObject;
            if (locElement != null)
            {
               RectangleF childRect = GetElementControlPosition(locElement);
               // While the running result is still empty, a child's rectangle replaces it rather
               // than being unioned, so the union does not stretch to the origin of an empty
               // rectangle.
               if (retVal.IsEmpty)
               {
                  retVal = childRect;
               }
               else
               {
                  retVal = RectangleF.Union(retVal, childRect);
               }
            }
         }

         return retVal;

      }

		/// <summary>
		/// Takes the bounding box in the element's own coordinates and pushes its top-left and
		/// bottom-right corners through each ancestor group's matrix, innermost first. The walk
		/// stops at the first ancestor that is not a group. The corners are then mapped to client
		/// pixels, and the result spans those two mapped corners.
		/// </summary>
		internal RectangleF GetElementPosition(SVGDOM.ISvgElement element)
		{
			SVGDOM.ISvgRect svgRect = (element as SVGDOM.CSVGVisibleShape).getBBox();
         PointF topleft = new PointF(svgRect.x, svgRect.y);
         PointF botright = new PointF(svgRect.x + svgRect.width, svgRect.y + svgRect.height);


         for (SVGDOM.CSVGGElement parent = element.ParentNode as SVGDOM.CSVGGElement; parent != null ; parent = parent.ParentNode as SVGDOM.CSVGGElement)
			{
            Matrix m = parent.GetMatrix();
            PointF[] pts;
            pts = new PointF[2]{topleft, botright};
            m.TransformPoints(pts);
				topleft = pts[0];
				botright = pts[1];
			}

			topleft = internalSVGToClient(topleft.X,topleft.Y);
			botright = internalSVGToClient(botright.X,botright.Y);

			return new RectangleF(topleft.X, topleft.Y, botright.X - topleft.X, botright.Y - topleft.Y);
		}

      /// <summary>
      /// Returns the text set by SetLastError; it stays null until the first load failure.
      /// </summary>
      public String GetLastError()
      {
         return _lastErrorDesc;
      }

      /// <summary>
      /// First requires the saved pointer to be within _scrollBoxWidth of some edge, then chooses a
      /// direction. The middle half of an edge pans straight and the outer quarters pan diagonally.
      /// Side edges are tested before top and bottom, so corners resolve by the side edge first.
      /// Example: a 400x200 control with pointer at (395,30) is in the right band (395 &gt; 385)
      /// with Y under 50, giving PanNorthEast. A point exactly on a boundary can fall through every
      /// test and give PanNone.
      /// </summary>
      private PanRegion GetScrollRegion()
      {
         if ((_savedMouseEventArgs.X <= this._scrollBoxWidth) || (_savedMouseEventArgs.X >= this.Width - this._scrollBoxWidth) ||
            (_savedMouseEventArgs.Y >= this.Height - this._scrollBoxWidth) || (_savedMouseEventArgs.Y <= this._scrollBoxWidth))
         {
            if ((_savedMouseEventArgs.X > this.Width - this._scrollBoxWidth) && (_savedMouseEventArgs.Y > this.Height * 0.25f) && (_savedMouseEventArgs.Y < this.Height * 0.75f))
            {
               return PanRegion.PanEast;
            } 
            if ((_savedMouseEventArgs.X > this.Width - this._scrollBoxWidth) && (_savedMouseEventArgs.Y < this.Height * 0.25f))
            {
               return PanRegion.PanNorthEast;
            } 
            if ((_savedMouseEventArgs.X > this.Width - this._scrollBoxWidth) && (_savedMouseEventArgs.Y > this.Height * 0.725f))
            {
               return PanRegion.PanSouthEast;
            } 
            if ((_savedMouseEventArgs.X < this._scrollBoxWidth) && (_savedMouseEventArgs.Y > this.Height * 0.25f) && (_savedMouseEventArgs.Y < this.Height * 0.75f)) 
            {
               return PanRegion.PanWest;
            } 
            if ((_savedMouseEventArgs.X < this._scrollBoxWidth) && (_savedMouseEventArgs.Y < this.Height * 0.25f)) 
            {
               return PanRegion.PanNorthWest;
            } 
            if ((_savedMouseEventArgs.X < this._scrollBoxWidth) && (_savedMouseEventArgs.Y > this.Height * 0.75f)) 
            {
               return PanRegion.PanSouthWest;
            } 
            if ((_savedMouseEventArgs.Y < this._scrollBoxWidth) && (_savedMouseEventArgs.X > this.Width * 0.25f) && (_savedMouseEventArgs.X < this.Width * 0.75f)) 
            {
               return PanRegion.PanNorth;
            } 
            if ((_savedMouseEventArgs.Y < this._scrollBoxWidth) && (_savedMouseEventArgs.X < this.Width * 0.25f)) 
            {
               return PanRegion.PanNorthWest;
            } 
            if ((_savedMouseEventArgs.Y < this._scrollBoxWidth) && (_savedMouseEventArgs.X > this.Width * 0.75f)) 
            {
               return PanRegion.PanNorthEast;
            } 
            if ((_savedMouseEventArgs.Y > this.Height - this._scrollBoxWidth) && (_savedMouseEventArgs.X > this.Width * 0.25f) && (_savedMouseEventArgs.X < this.Width * 0.75f)) 
            {
               return PanRegion.PanSouth;
            } 
            if ((_savedMouseEventArgs.Y > this.Height - this._scrollBoxWidth) && (_savedMouseEventArgs.X < this.Width * 0.25f)) 
            {
               return PanRegion.PanSouthWest;
            } 
            if ((_savedMouseEventArgs.Y > this.Height - this._scrollBoxWidth) && (_savedMouseEventArgs.X > this.Width * 0.75f)) 
            {
               return PanRegion.PanSouthEast;
            } 
         }
         return PanRegion.PanNone;
      }


      /// <summary>
      /// Returns the current document's image cache, or null when no document is loaded.
      /// </summary>
      public Hashtable ImageCache()
      {
         if (_SVGDoc == null)
         {
            return null;
         }
         return _SVGDoc.imageCache;
      }
      private void InitializeComponent()
      {
         this.components = new System.ComponentModel.Container();
         this.timer = new System.Windows.Forms.Timer(this.components);
         this.contextMenu = new System.Windows.Forms.ContextMenu();
         this.menuOriginalView = new System.Windows.Forms.MenuItem();
         this.mnuZoomOut = new System.Windows.Forms.MenuItem();
         this.mnuOrigionalView = new System.Windows.Forms.MenuItem();
         this.menuViewSource = new System.Windows.Forms.MenuItem();
         this.scrollTimer = new System.Windows.Forms.Timer(this.components);
         // 
         // timer
         // 
         this.timer.Enabled = true;
         this.timer.Interval = 500;
         this.timer.Tick += new System.EventHandler(this.timer_Tick);
         // 
         // contextMenu
         // 
         this.contextMenu.MenuItems.AddRange(new MenuItem[] {
                                                               this.menuOriginalView,
                                                               this.mnuZoomOut,
                                                               this.mnuOrigionalView,
                                                               this.menuViewSource});
         // 
         // menuOriginalView
         // 
         this.menuOriginalView.Index = 0;
         this.menuOriginalView.Text = "Original View";
         this.menuOriginalView.Click += new System.EventHandler(this.menuOriginalView_Click);
         // 
         // mnuZoomOut
         // 
         this.mnuZoomOut.Index = 1;
         this.mnuZoomOut.Text = "Zoom Out";
         this.mnuZoomOut.Click += new System.EventHandler(this.mnuZoomOut_Click);
         // 
         // mnuOrigionalView
         // 
         this.mnuOrigionalView.Index = 2;
         this.mnuOrigionalView.Text = "Reload";
         this.mnuOrigionalView.Click += new System.EventHandler(this.mnuOrigionalView_Click);
         // 
         // menuViewSource
         // 
         this.menuViewSource.Index = 3;
         this.menuViewSource.Text = "View Source";
         this.menuViewSource.Click += new System.EventHandler(this.menuViewSource_Click);
         // 
         // scrollTimer
         // 
         this.scrollTimer.Interval = 25;
         this.scrollTimer.Tick += new System.EventHandler(this.scrollTimer_Tick);
         // 
         // SVGViewControl
         // 
         this.BackColor = System.Drawing.Color.White;
         this.ContextMenu = this.contextMenu;
         this.Name = "SVGViewControl";
         this.Size = new System.Drawing.Size(104, 39);
         this.Click += new System.EventHandler(this.SVGViewControl_Click);
         this.Load += new System.EventHandler(this.SVGViewControl_Load);
         this.SizeChanged += new System.EventHandler(this.SVGViewControl_SizeChanged);
         this.MouseUp += new System.Windows.Forms.MouseEventHandler(this.SVGViewControl_MouseUp);
         this.DoubleClick += new System.EventHandler(this.SVGViewControl_DoubleClick);
         this.MouseMove += new System.Windows.Forms.MouseEventHandler(this.SVGViewControl_MouseMove);
         this.MouseWheel += new System.Windows.Forms.MouseEventHandler(this.SVGViewControl_MouseWheel);
         this.MouseLeave += new System.EventHandler(this.SVGViewControl_MouseLeave);
         this.MouseDown += new System.Windows.Forms.MouseEventHandler(this.SVGViewControl_MouseDown);

      }

      /// <summary>
      /// Render thread body. It first builds the screen Graphics, the canvas bitmap and the canvas
      /// Graphics under the lock. It then loops while _bAnimating, repainting the canvas when
      /// something is dirty or the mouse is down, and copying the canvas or the drag box to the
      /// screen. When the loop ends it disposes its Graphics objects under the lock.
      /// </summary>
      protected void InternalAnimate1()
      {
         // Outside an Internet Explorer host, this spins without sleeping until the control has
         // been given a parent.
         if (!IsInternetExplorer)
         {
            // allow the control to be placed on a form
            do
            {
            } while (this.Parent == null);
         }

         // Make sure we are using the standard cultures
         CultureInfo new_culture = new CultureInfo(CultureInfo.CurrentCulture.ToString());
         // Number formatting on this thread uses "." and "," whatever the user's locale, so
         // numeric values in the document read the same everywhere.
         new_culture.NumberFormat.NumberDecimalSeparator = ".";
         new_culture.NumberFormat.NumberGroupSeparator = ",";
         Thread.CurrentThread.CurrentCulture = new_culture;

         
         // Exceptions from acquiring the mutex are swallowed, and setup continues.
         try
         {
            mutexPaint.WaitOne();
		   } 
         catch (Exception)
         {
         }

         //release the old g object if it exists.
         if (_g != null)
         {
            try
            {
               _g.Dispose();
            }
            catch (Exception ex)
            {
               ex = ex;
            }
         }

         _g = this.CreateGraphics();
			_g.SmoothingMode = SmoothingMode.AntiAlias;
			_g.CompositingQuality = CompositingQuality.HighQuality;

         if (_canvas1 != null)
            _canvas1.Dispose();

         // opera memory issue with large graphics objects
         if (this.Width > 3000 || this.Height > 3000)
         {
			    // Above 3000 pixels in either direction the canvas is fixed at 800x600, and each
			    // frame is stretched to the control's size by DrawImage.
			    _canvas1 = new Bitmap(800, 600, _g);
         }
         else if(this.Width != 0 && this.Height != 0)
         {
                 _canvas1 = new Bitmap(this.Width, this.Height, _g);
         }
         else
         {
             // With a zero width or height no bitmap can be created, so the thread ends here
             // without entering the loop.
             return;
         }

         if (gmem1 != null)
            gmem1.Dispose();

         // The canvas Graphics takes the public rendering settings, which stay fixed for this
         // thread's lifetime.
         gmem1 = Graphics.FromImage(_canvas1);
         gmem1.CompositingQuality = CompositingQuality;
         gmem1.InterpolationMode = InterpolationMode;
         gmem1.SmoothingMode = SmoothingMode;
         gmem1.CompositingMode = CompositingMode;
         gmem1.PixelOffsetMode = PixelOffsetMode;
         gmem1.TextRenderingHint = TextRenderingHint;
         mutexPaint.ReleaseMutex();

         while (_bAnimating)
         {

            // While dragging, the canvas is not repainted; the lock is taken so the rubber band is
            // drawn over the frozen last frame.
            if (!_bDraggingMouse)
            {
               mutexPaint.WaitOne();
               // The transform is reset and the page scale reapplied every pass; PaintSVGElements
               // resets the transform again before drawing.
               gmem1.ResetTransform();
               gmem1.PageScale = _PageScale;
               //Check to see if we need to redraw the entire canvas
               if (_SVGDoc.HasAnimationElements == true)
               {

                  // Animation elements are advanced every pass before the dirty check, so a change
                  // they make can trigger the repaint below.
                  _drawSVG.AnimateRootNode(_SVGRootElement);
               }
               // Idle case, with nothing dirty and no button held: paint once, then wait in 50 ms
               // steps while releasing the lock. The wait ends when something marks the root
               // dirty, a drag starts or animation stops, and then a fresh frame is painted. In an
               // Internet Explorer host the wait is skipped and the loop repaints every pass.
               if (_SVGDoc.dirtyElementList.Count == 0 && _bMouseDown == false )
               {
                  if (_RefreshRate != 0)
                  {
                     // The dirty list is cleared before painting, so anything marked dirty during
                     // the paint stays in the list and causes the next pass to repaint.
                     _SVGDoc.dirtyElementList.Clear();
         
                     gmem1.Clear(this.BackColor);
                     PaintSVGElements(gmem1, null);

                     if (_SVGDoc.dirtyElementList.Count == 0 && !IsInternetExplorer)
                     {
                        // wait until something changes before painting again
                        while (_bAnimating && !_bDraggingMouse && _SVGDoc.dirtyElementList.Count == 0)
                        {
                           mutexPaint.ReleaseMutex();
                           Thread.Sleep(50);
                           mutexPaint.WaitOne();
                        }
                        gmem1.Clear(this.BackColor);
                        _SVGDoc.dirtyElementList.Clear();
                        PaintSVGElements(gmem1, null);
                     }
                  }
               }
               else
               {
                  
                  // Dirty or mouse-down case: always a full repaint on a cleared canvas.
                  gmem1.Clear(this.BackColor);
                  _SVGDoc.dirtyElementList.Clear();
                  PaintSVGElements(gmem1, null);
                  
               }
            }
            else
            {
               mutexPaint.WaitOne();
               
            }
            //Copy the memory buffer over.
            if (_bDraggingMouse && _startdragMouseEventArgs != null && _enddragMouseEventArgs != null)
            {
               // The screen is refreshed only when the drag size has changed. Example: start
               // (10,10) and end (110,60) give a box of 10,10,100,50, and the red outline is drawn
               // at 9,9,102,52.
               if (_startdragMouseEventArgs != null && _enddragMouseEventArgs != null && 
                  (_lastDragBox.Width != _enddragMouseEventArgs.X - _startdragMouseEventArgs.X || _lastDragBox.Height != _enddragMouseEventArgs.Y - _startdragMouseEventArgs.Y))
               {
                  _g.DrawImage(_canvas1, 0, 0, Width, Height);
                  if (_startdragMouseEventArgs != null && _enddragMouseEventArgs != null)
                  {
                     _lastDragBox = new RectangleF(_startdragMouseEventArgs.X, _startdragMouseEventArgs.Y, _enddragMouseEventArgs.X - _startdragMouseEventArgs.X, _enddragMouseEventArgs.Y - _startdragMouseEventArgs.Y);
                  }

                  _g.DrawRectangle(Pens.BlueViolet, _lastDragBox.X, _lastDragBox.Y, _lastDragBox.Width, _lastDragBox.Height);
                  _lastDragBox.Inflate(1,1);
                  _g.DrawRectangle(Pens.Red, _lastDragBox.X, _lastDragBox.Y, _lastDragBox.Width, _lastDragBox.Height);
                  // Shrinking back restores the stored box, so the next size comparison uses the
                  // blue box rather than the red outline.
                  _lastDragBox.Inflate(-1,-1);
               }
            }
            else if (_bAnimating)
            {
               try
               {
                  _g.DrawImage(_canvas1, 0, 0, Width, Height);
               }
               catch (Exception)
               {
                  // this may happen if you lock-up the screen by performing lots of actions on a slow processor at the same time...
               }
            }
            mutexPaint.ReleaseMutex();
         }
         // The Graphics objects are disposed under the lock; the canvas bitmap is kept until the
         // next thread replaces it.
         mutexPaint.WaitOne();
         _g.Dispose();
         gmem1.Dispose();
         mutexPaint.ReleaseMutex();
		}


		//Convert SVG coordinates to client
		private PointF internalSVGToClient(float X, float Y)
		{
			float X1 = 0;
			float Y1 = 0;

			if (_SVGRootElement == null)
				return new PointF();

			float ScaleY = Height / _SVGRootElement.viewBox.animVal.height;
			float ScaleX = Width / _SVGRootElement.viewBox.animVal.width;

			if (ScaleY < ScaleX)
			{
				X1 = (X - _SVGRootElement.viewBox.animVal.x) * ScaleY;
				Y1 = (Y - _SVGRootElement.viewBox.animVal.y) * ScaleY;
			}
			else
			{
				X1 = (X - _SVGRootElement.viewBox.animVal.x) * ScaleX;
				Y1 = (Y - _SVGRootElement.viewBox.animVal.y) * ScaleX;
			}

			X1 /= _SVGRootElement.currentScale;
			Y1 /= _SVGRootElement.currentScale;

			X1 += _SVGRootElement.currentTranslate.x;
			Y1 += _SVGRootElement.currentTranslate.y;
			return new PointF(X1 + 1, Y1 + 1);
		}

      /// <summary>
      /// Sets the view box directly, without touching the zoom stack. The render thread is
      /// suspended during the four writes so it never reads a half-changed box. With no render
      /// thread the box is left as it is and the root is only marked dirty.
      /// </summary>
      internal void InternalZoomOut(float x, float y, float width, float height)
      {
         if (AnimateThread1 != null)
         {
            AnimateThread1.Suspend();

            _SVGRootElement.viewBox.animVal.height = height;
            _SVGRootElement.viewBox.animVal.width = width;
            _SVGRootElement.viewBox.animVal.x = x;
            _SVGRootElement.viewBox.animVal.y = y;

            if (Zoom != null)
            {
               Zoom(new RectangleF(x, y, width, height));
            }
            AnimateThread1.Resume();
         }

         SetDocumentAsDirty();
      }

      /// <summary>
      /// Parses with a "." decimal culture and restores the caller's culture on every return. It
      /// stops the old render thread, creates a new document configured from this control, and
      /// loads it as a URL or as XML text depending on bIsURL. It then binds the root and restarts
      /// rendering, fires DocumentLoaded, and zooms to a "#" fragment target if there is one. Any
      /// failure returns false, with the error text set and the document cleared.
      /// </summary>
      internal bool LoadSVGDocument(string DocPath, bool bIsURL)
      {
         _defaultDecimalString = Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator;
         _cultureInfo = Thread.CurrentThread.CurrentCulture;
         SetUICultureToDecimal();

			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
			this.Controls.Clear();
		
         _zoomRectangles.Clear();
         // Only the first load, or the first after a resize, records the control size used for the
         // new document.
         if (_origionalHeight == -1)
         {
		      _origionalHeight = this.Height;
            _origionalWidth = this.Width;
         }

			try
			{
            if (AnimateThread1 != null)
            {
               StopAnimation();
            }
            try
            {
               if (_g != null)
               {
                  _g.Dispose();
               }
            }
            catch (System.Exception e)
            {
               e = e;
            }
				_g = this.CreateGraphics();
            _g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAliasGridFit; 
            this.svg.SVGUserControl = this;


				string referrer = "";
				// The old document's base URI becomes the new document's referrer before the old
				// document is emptied and disposed.
				if (_SVGDoc != null)
				{
					referrer = _SVGDoc.BaseURI;
					_SVGDoc.RemoveAll();
					_SVGDoc.Dispose();
				}

            // The new document gets the screen DPI and the recorded control size, plus the current
            // XSL transform text.
            _SVGDoc = this.svg.CreateSVGDocument(_g.DpiX, _origionalWidth, _origionalHeight, XslTransform) as SVGDOM.CSVGDocument;
            _SVGDoc.referrer = referrer;
            _SVGDoc.SVGUserControl = this;
            _SVGDoc.compileParmeters = this.compileParmeters;
            _SVGDoc.SecurityLevel = this._SecurityLevel;
            _SVGDoc.proxyUrl = _proxyUrl;
            _SVGDoc.proxyUserName = _proxyUserName;
            _SVGDoc.proxyPassword = _proxyPassword;
            // With a null resolver, the XmlDocument loading code does not fetch external DTDs or
            // entities while parsing.
            _SVGDoc.XmlResolver = null;


				// DocumentChanged sends a navigation request back through the src setter; content
				// changes wake the render thread.
				IDocumentEvents evts = _SVGDoc;
            evts.DocumentChanged += new SVGDOM.Extended.DocumentChangedEventHandler(this.SVGDocChanged);
            evts.DocumentContentChanged += new SVGDOM.Extended.DocumentContentChangedEventHandler(this.DocumentContentChanged);

				try
				{
					if (bIsURL)
					{
						_SVGDoc.Load(DocPath);
					}
					else
					{
						_SVGDoc.LoadXml(DocPath);
					}
					
				}
				catch (XmlException e)
				{
					SetLastError(e);
					DumpException(e);
					System.Windows.Forms.Cursor.Current = this.Cursor;
					SetUICultureToDefault();
					return false;
				}
				catch (FileNotFoundException e)
				{
					DumpException(e);
					SetLastError(e);
					System.Windows.Forms.Cursor.Current = this.Cursor;
					SetUICultureToDefault();
					return false;
				}

				// Fails when the document has no svg root element; the render thread is started
				// inside this call.
				bool retVal = LoadSVGViewElements(true);

				if (retVal == false)
				{
					System.Windows.Forms.Cursor.Current = this.Cursor;
					SetUICultureToDefault();
					return retVal;
				}

            _SVGDoc.FireDocumentLoaded();


				//Check for a ID shortcut on the document
				int idIndex = _SRC.IndexOf('#');
            string ID;
            SVGDOM.ISvgLocatable svgElement;
            SVGDOM.ISvgRect svgRect;
				if (idIndex != -1)
				{
					ID = _SRC.Substring(idIndex, _SRC.Length - idIndex);
               svgElement = this._SVGDoc.GetElementById(ID) as SVGDOM.ISvgLocatable;
					if (svgElement != null)
					{
						svgRect = svgElement.getBBox();
                  ZoomIn(svgRect.x, svgRect.y, svgRect.width, svgRect.height);
					}
				}
			}
			catch (Exception e)
			{
            DumpException(e);
				SetLastError(e);
				// Ok so we failed to load just dump the whole lot
				_SRC = "";
				_SVGDoc = null;
				_SVGRootElement = null;
				SetUICultureToDefault();
				return false;
			}

         EstablishPages();

         // A root with zoom and pan disabled hides the "Zoom Out" and "Reload" menu items;
         // otherwise they are shown again.
         if (_SVGRootElement.zoomAndPan == SVGZoomAndPanType.SVG_ZOOMANDPAN_DISABLE)
         {
            this.mnuZoomOut.Visible = false;
            this.mnuOrigionalView.Visible = false;
         }
         else
         {
            this.mnuZoomOut.Visible = true;
            this.mnuOrigionalView.Visible = true;
         }
         // Invalidate leads to OnPaint, which marks the root dirty so the new render thread paints
         // the first frame.
         this.Invalidate();
         SetUICultureToDefault();
         return true;
      }

      /// <summary>
      /// Binds the root element and sets its viewport to the control's size, with an optional
      /// forced redraw. It records the current view box as the original and replaces any render
      /// thread with a new one. It is called after a load, from the Load event and after a resize,
      /// and returns false with no document or no svg root.
      /// </summary>
      private bool LoadSVGViewElements(bool bForceRedraw)
      {
			if (_SVGDoc == null)
         {
            return false;
         }

         _SVGRootElement = _SVGDoc.rootElement as SVGDOM.CSVGSVGElement;

         if (_SVGRootElement == null)
			{
				return false;
         }

         _SVGDocumentController = _SVGRootElement;

         _SVGRootElement.viewport.x = 0;
         _SVGRootElement.viewport.y = 0;
         _SVGRootElement.viewport.width = this.Width;
         _SVGRootElement.viewport.height = this.Height;
         if (bForceRedraw)
		   {
    		  _SVGRootElement.forceRedraw();
            
         }

         _drawSVG._SVGControl = this;
			_SVGRootElement.viewport.x = 0;
			_SVGRootElement.viewport.y = 0;
			_SVGRootElement.viewport.width = this.Width;
			_SVGRootElement.viewport.height = this.Height;
         // Because this also runs after a resize, whatever view box is current at that moment
         // becomes the one "Original View" returns to.
         _origionalViewBoxHeight = _SVGRootElement.viewBox.animVal.height;
         _origionalViewBoxWidth = _SVGRootElement.viewBox.animVal.width;
         _origionalViewBoxX = _SVGRootElement.viewBox.animVal.x;
         _origionalViewBoxY = _SVGRootElement.viewBox.animVal.y;

         // Any earlier render thread is aborted before the new one starts; exceptions from Abort
         // are ignored.
         if (AnimateThread1 != null)
         {
            try
            {
               AnimateThread1.Abort();
            }
            catch (System.Exception ex)
            {
               ex = ex;
            }
            AnimateThread1 = null;
         }
         // The new thread takes the configured priority, and _bAnimating is set before Start so
         // its loop runs straight away.
         this.AnimateThread1 = new Thread(new ThreadStart(InternalAnimate1));
         this.AnimateThread1.Priority = _AnimateThreadPriority;
         _bAnimating = true;
         AnimateThread1.Start();
         this.Invalidate();
			return true;
      }

		/// <summary>
		/// Returns to the recorded view box and empties the zoom stack, so a later ZoomOut has
		/// nothing to pop.
		/// </summary>
		private void menuOriginalView_Click(object sender, System.EventArgs e)
		{
         InternalZoomOut(_origionalViewBoxX, _origionalViewBoxY, _origionalViewBoxWidth, _origionalViewBoxHeight);
			_zoomRectangles.Clear();
			ResumeAnimation();
			this.Invalidate();
		}

		private void menuViewSource_Click(object sender, System.EventArgs e)
		{
         ViewSource();
		}

		/// <summary>
		/// Handler for the menu item captioned "Reload", which reloads the current source.
		/// </summary>
		private void mnuOrigionalView_Click(object sender, System.EventArgs e)
		{
         OriginalView();
		}

		private void mnuZoomOut_Click(object sender, System.EventArgs e)
		{
         ZoomOut();
		}


		/// <summary>
		/// Hit test that passes pt unconverted to each direct child of the root element that
		/// handles mouse events. A later child's hit overwrites an earlier one, so the last hit
		/// wins. Only visible shapes are returned. It gives up and returns null if the paint lock
		/// is not free within 5 seconds, and exceptions during the test leave the result as found
		/// so far.
		/// </summary>
		public XmlElement NodeAt(PointF pt)
		{
         SVGDOM.CSVGVisibleShape retval = null;

         if (!this.mutexPaint.WaitOne(5000, false))
         {
            return null;
         }
         try
         {
         SVGDOM.MouseEventArgsF localargs = new MouseEventArgsF();
         
         localargs.X = pt.X;
         localargs.Y = pt.Y;
         foreach (XmlNode node in this._SVGRootElement.ChildNodes)
         {
            SVGDOM.Internal.SupportsMouseEvents element = node as SVGDOM.Internal.SupportsMouseEvents;
            
            if (element != null)
            {
               XmlNode resultNode = element.InternalMouseMove(pt,localargs);
               if (resultNode != null)
               {
                  retval = resultNode as SVGDOM.CSVGVisibleShape;
               }
            }
         }
         }
         catch (System.Exception)
         {
         }
         this.mutexPaint.ReleaseMutex();

         return retval;
		}

		/// <summary>
		/// With the wheel and zoom-and-pan enabled, the view box moves up or down by 0.1% of its
		/// width per wheel unit. Example: width 1000 and one notch up (delta 120) lowers y by 120.
		/// The base handler, and therefore MouseWheel subscribers, runs only in that case.
		/// </summary>
		protected override void OnMouseWheel(MouseEventArgs e)
		{
         this.ResumeAnimation();
         if (!this.DisableMouseWheel)
         {
            ISvgZoomAndPan zoom = this._SVGRootElement;
            if (zoom != null && zoom.zoomAndPan != SVGZoomAndPanType.SVG_ZOOMANDPAN_DISABLE)
            {
               base.OnMouseWheel(e);

               SVGDOM.ISvgRect rect = this._SVGRootElement.viewBox.animVal;
               rect.y -= (this._SVGRootElement.viewBox.animVal.width * (0.001f * e.Delta));
               SetDocumentAsDirty();
            }
         }
		}


		/// <summary>
		/// Nothing is drawn on the UI thread; the render thread is woken and the root marked dirty,
		/// so it repaints the canvas and copies it to the screen.
		/// </summary>
		protected override void OnPaint(PaintEventArgs e)
		{
			ResumeAnimation();
         SetDocumentAsDirty();
		}

		/// <summary>
		/// Once a document is loaded the background is not erased here, because the render loop
		/// clears its canvas with BackColor itself.
		/// </summary>
		protected override void OnPaintBackground(PaintEventArgs pevent)
		{
			if (_SVGDoc == null)
			{
				base.OnPaintBackground(pevent);
			}
		}

		/// <summary>
		/// Reassigning the current source through its setter reloads the document from scratch,
		/// which discards zoom and any script changes. The URL takes precedence over the XML text,
		/// and with neither set it only repaints.
		/// </summary>
		public void OriginalView()
		{
			if (src.Length != 0)
			{
				src = _SRC;
			}
			else if (srcXML.Length != 0)
			{
				srcXML = _SRCXML;
			}
         ResumeAnimation();
         this.Invalidate();
		}

      /// <summary>
      /// Draws the root element onto any Graphics. The transform is reset first, so transforms from
      /// earlier draws do not build up; a non-null matrix replaces it. Every call in this control
      /// passes null.
      /// </summary>
      public void PaintSVGElements(Graphics g, System.Drawing.Drawing2D.Matrix transform)
		{
			if (_drawSVG != null && _SVGRootElement != null)
			{
            g.ResetTransform();
            if (transform != null)
            {
               g.Transform = transform;
            }
            _SVGRootElement.OnDraw(g);
			}
		}

		/// <summary>
		/// Shows the print dialog with a page range only for multi-page documents and zeroes all
		/// margins. Each selected page is printed as its own job by switching Page and calling
		/// Print. The whole range repeats once per requested copy, and the original page is
		/// restored afterwards.
		/// </summary>
		public DialogResult Print()
		{
         PrintDialog myDlg = new PrintDialog();
         PrinterSettings ps = new PrinterSettings();

                
         myDlg.PrinterSettings = ps;

         PrintDocument myDoc = new PrintDocument();
         myDlg.Document = myDoc;
         myDoc.PrintPage += new PrintPageEventHandler(this.PrintPage);

         int currentPage = this.Page;

         if (PageCount > 1)
         {
            myDlg.AllowSomePages = true;
            myDlg.PrinterSettings.FromPage = 1;
            myDlg.PrinterSettings.ToPage = PageCount;
         }
         else
         {
            myDlg.PrinterSettings.FromPage = 1;
            myDlg.PrinterSettings.ToPage = 1;
         }
         myDlg.PrinterSettings.DefaultPageSettings.Margins.Bottom = 0;
         myDlg.PrinterSettings.DefaultPageSettings.Margins.Left = 0;
         myDlg.PrinterSettings.DefaultPageSettings.Margins.Right = 0;
         myDlg.PrinterSettings.DefaultPageSettings.Margins.Top = 0;

         myDoc.PrinterSettings.DefaultPageSettings.Margins.Bottom = 0;
         myDoc.PrinterSettings.DefaultPageSettings.Margins.Left = 0;
         myDoc.PrinterSettings.DefaultPageSettings.Margins.Right = 0;
         myDoc.PrinterSettings.DefaultPageSettings.Margins.Top = 0;
        
         myDoc.DefaultPageSettings.Margins.Bottom = 0;
         myDoc.DefaultPageSettings.Margins.Left = 0;
         myDoc.DefaultPageSettings.Margins.Right = 0;
         myDoc.DefaultPageSettings.Margins.Top = 0;

         DialogResult dialogResult = myDlg.ShowDialog();

                
         // handle multiple copies
         if (dialogResult == DialogResult.OK)
         {
            // The dialog's pages are 1-based and ToPage is used as an exclusive bound on 0-based
            // indexes, so a range of 2 to 3 prints indexes 1 and 2.
            int fromPage = myDoc.PrinterSettings.FromPage - 1;
            if (fromPage < 0)
            {
               fromPage = 0;
            }
            int toPage = myDoc.PrinterSettings.ToPage;
            if (toPage < fromPage)
            {
               return dialogResult;
            }
            for (int i = 0; i < myDoc.PrinterSettings.Copies; i++)
            {

               for (int j = fromPage; j < toPage; j++)
               {
                  this.Page = j;
                  myDoc.Print();
               }
            }
         }
         this.Page = currentPage;
         return dialogResult;

		}


      /// <summary>
      /// Prints without a dialog, each page as a separate job.
      /// </summary>
      public void PrintHeadless()
      {
         // set up a printer settings object
         PrinterSettings printerSettings = new PrinterSettings();

         // set up a print document and send messages to this control
         PrintDocument printDocument = new PrintDocument();
         // A fresh PrinterSettings object selects the default printer, with no dialog.
         printDocument.PrinterSettings = printerSettings;
         printDocument.PrintPage += new PrintPageEventHandler(this.PrintPage);

         int currentPage = this.Page;


         // let the document know how many pages we have
         if (PageCount > 1)
         {
            printerSettings.FromPage = 1;
            printerSettings.ToPage = PageCount;
         }
         else
         {
            printerSettings.FromPage = 1;
            printerSettings.ToPage = 1;
         }


         // zero the margins!
         printerSettings.DefaultPageSettings.Margins.Bottom = 0;
         printerSettings.DefaultPageSettings.Margins.Left = 0;
         printerSettings.DefaultPageSettings.Margins.Right = 0;
         printerSettings.DefaultPageSettings.Margins.Top = 0;

         printDocument.DefaultPageSettings.Margins.Bottom = 0;
         printDocument.DefaultPageSettings.Margins.Left = 0;
         printDocument.DefaultPageSettings.Margins.Right = 0;
         printDocument.DefaultPageSettings.Margins.Top = 0;

         // FromPage is turned into a 0-based index and kept at zero or above.
         int fromPage = printDocument.PrinterSettings.FromPage - 1;
         if (fromPage < 0)
         {
            fromPage = 0;
         }
         // ToPage is an exclusive bound, as in Print. Example: pages 1 to 2 become indexes 0 and 1.
         int toPage = printDocument.PrinterSettings.ToPage;
         if (toPage < fromPage)
         {
            return;
         }
                  
         for (int j = fromPage; j < toPage; j++)
         {
            this.Page = j;
            printDocument.Print();
         }
         this.Page = currentPage;
      }

		/// <summary>
		/// Called once per printed page. It temporarily resizes the control to the printable area
		/// so the drawing is laid out for the page, and pauses the render thread while this thread
		/// paints. The print events surround the paint, and the size, animation and _bPrinting are
		/// restored afterwards.
		/// </summary>
		private void PrintPage(Object sender, PrintPageEventArgs ev)
		{
         this._bPrinting = true;
			ev.Graphics.CompositingQuality = CompositingQuality;
			ev.Graphics.InterpolationMode = InterpolationMode;
			ev.Graphics.SmoothingMode = SmoothingMode;
			ev.Graphics.CompositingMode = CompositingMode;
			ev.Graphics.PixelOffsetMode = PixelOffsetMode;
			ev.Graphics.TextRenderingHint = TextRenderingHint;

         int oldwidth = this.Width;
         int oldheight = this.Height;
         
         // Changing Width and Height raises SizeChanged; _bPrinting, set above, keeps that handler
         // from restarting rendering.
         this.Width = (int)ev.Graphics.VisibleClipBounds.Width;
         this.Height = (int)ev.Graphics.VisibleClipBounds.Height;

         this.SuspendAnimation();

         Thread.Sleep(1000);

         

			if (this.StartPrint != null)
			{
            this.StartPrint(ev.Graphics);
			}

         this.PaintSVGElements(ev.Graphics, null);

			ev.Graphics.Transform.Reset();

			if (this.EndPrint != null)
			{
				this.EndPrint(ev.Graphics);
			}

         Thread.Sleep(1000);

         ResumeAnimation();
			
         this.Width = oldwidth;
         this.Height = oldheight;
			this._bPrinting = false;

		}

		/// <summary>
		/// Tries Resume whenever the thread is not running, including when it is only sleeping in
		/// the idle wait. Every exception is swallowed, because Resume throws on a thread that is
		/// not suspended. The states are compared exactly, so combined flag values reach the second
		/// branch.
		/// </summary>
		public void ResumeAnimation()
		{
			try
			{
            if (AnimateThread1 != null)
            {
               if (AnimateThread1.ThreadState == System.Threading.ThreadState.Suspended ||
                  AnimateThread1.ThreadState == System.Threading.ThreadState.WaitSleepJoin ||
                  AnimateThread1.ThreadState == System.Threading.ThreadState.SuspendRequested)
               {
                  try
                  {
                     AnimateThread1.Resume();
                  }
                  catch (System.Exception e1)
                  {
                     e1 = e1;
                  }
               }
               else if (AnimateThread1.ThreadState != System.Threading.ThreadState.Running)
               {
                  try
                  {
                     AnimateThread1.Resume();
                  }
                  catch (System.Exception e2)
                  {
                     e2 = e2;
                  }
               }
            }
			}
			catch (System.Exception e)
			{
				e = e;
			}
		}

		/// <summary>
		/// Filter indexes are 1-based: 1 SVG, 2 BMP, 3 GIF, 4 PNG, 5 JPEG, 6 TIFF, 7 executable.
		/// SVG writes the document's XML. The image formats render a control-sized bitmap with the
		/// public settings while the render thread is paused. The executable choice skips painting
		/// and asks the document to write itself.
		/// </summary>
		public DialogResult SaveAs()
		{

         SaveFileDialog mySaveDialog = new SaveFileDialog();
         mySaveDialog.Filter = "SVG Document (*.svg)|*.svg|Bitmap (*.bmp)|*.bmp|GIF (*.gif)|*.gif|PNG (*.png)|*.png|Jpeg (*.jpg)|*.jpg|Tiff (*.tif)|*.tif|Exe(*.exe)|*.exe";
         mySaveDialog.FilterIndex = 0;
         mySaveDialog.RestoreDirectory = true;

         DialogResult dialogResult = mySaveDialog.ShowDialog();
         if (dialogResult == DialogResult.OK)
         {
            if (mySaveDialog.FilterIndex == 1)
            {
               if (_SVGDoc != null)
               {
                  _SVGDoc.Save(mySaveDialog.FileName);
               }
               return dialogResult;
            }
            else
            {
               Bitmap tempCanvas = new Bitmap(this.Width, this.Height);

               Graphics memG = System.Drawing.Graphics.FromImage(tempCanvas);
               memG.Clear(BackColor);
               memG.CompositingQuality = CompositingQuality;
               memG.InterpolationMode = InterpolationMode;
               memG.SmoothingMode = SmoothingMode;
               memG.CompositingMode = CompositingMode;
               memG.PixelOffsetMode = PixelOffsetMode;
               memG.TextRenderingHint = TextRenderingHint;
               // Index 1 has already returned above, so this excludes only the executable choice
               // from painting.
               if (mySaveDialog.FilterIndex != 1 && mySaveDialog.FilterIndex != 7)
               {
                  this.SuspendAnimation();
                  PaintSVGElements(memG, null);
                  this.ResumeAnimation();
               }

               if (mySaveDialog.FilterIndex == 3)
               {
                  tempCanvas.Save(mySaveDialog.FileName, System.Drawing.Imaging.ImageFormat.Gif);
                  return dialogResult;
               }
               if (mySaveDialog.FilterIndex == 2)
               {
                  tempCanvas.Save(mySaveDialog.FileName, System.Drawing.Imaging.ImageFormat.Bmp);
                  return dialogResult;
               }
               if (mySaveDialog.FilterIndex == 4)
               {
                  tempCanvas.Save(mySaveDialog.FileName, System.Drawing.Imaging.ImageFormat.Png);
                  return dialogResult;
               }
               if (mySaveDialog.FilterIndex == 5)
               {
                  tempCanvas.Save(mySaveDialog.FileName, System.Drawing.Imaging.ImageFormat.Jpeg);
                  return dialogResult;
               }
               if (mySaveDialog.FilterIndex == 6)
               {
                  tempCanvas.Save(mySaveDialog.FileName, System.Drawing.Imaging.ImageFormat.Tiff);
                  return dialogResult;
               }
               if (mySaveDialog.FilterIndex == 7)
               {
                  _SVGDoc.SaveAsExecutable(mySaveDialog.FileName);
               }
               
            }
         }
         return dialogResult;
      }

      /// <summary>
      /// Chooses the format by the case-insensitive ending of the name. A name with no recognised
      /// ending is still rendered, but nothing is written.
      /// </summary>
      public void SaveAs(string filename)
      {
         string strUpper = filename.ToUpper();

         if (strUpper.EndsWith("SVG"))
         {
            if (_SVGDoc != null)
            {
               _SVGDoc.Save(filename);
            }
         }
         else
         {
            Bitmap tempCanvas = new Bitmap(this.Width, this.Height);

            Graphics memG = System.Drawing.Graphics.FromImage(tempCanvas);
            memG.Clear(BackColor);
            memG.CompositingQuality = CompositingQuality;
            memG.InterpolationMode = InterpolationMode;
            memG.SmoothingMode = SmoothingMode;
            memG.CompositingMode = CompositingMode;
            memG.PixelOffsetMode = PixelOffsetMode;
            memG.TextRenderingHint = TextRenderingHint;
            this.SuspendAnimation();
            PaintSVGElements(memG, null);
            this.ResumeAnimation();
            if (strUpper.EndsWith("GIF"))
            {
               tempCanvas.Save(filename, System.Drawing.Imaging.ImageFormat.Gif);
            }
            else if (strUpper.EndsWith("BMP"))
            {
               tempCanvas.Save(filename, System.Drawing.Imaging.ImageFormat.Bmp);
            }
            else if (strUpper.EndsWith("PNG"))
            {
               tempCanvas.Save(filename, System.Drawing.Imaging.ImageFormat.Png);
            }
            else if (strUpper.EndsWith("JPG"))
            {
               tempCanvas.Save(filename, System.Drawing.Imaging.ImageFormat.Jpeg);
            }
            else if (strUpper.EndsWith("TIF"))
            {
               tempCanvas.Save(filename, System.Drawing.Imaging.ImageFormat.Tiff);
            }
            else if (strUpper.EndsWith("EXE"))
            {
               _SVGDoc.SaveAsExecutable(filename);
            }
            
         }
      }

      /// <summary>
      /// Fires every 25 ms while MouseMove keeps the timer on, that is, while the pointer is in an
      /// edge band and panning is allowed.
      /// </summary>
      private void scrollTimer_Tick(object sender, System.EventArgs e)
      {
         ScrollViewport();
      }

      /// <summary>
      /// Each tick shifts the view box by 1% of its width or height in the pan direction and sets
      /// the matching pan cursor. Example: width 1000 moves x by 10 per tick, 400 units a second at
      /// 40 ticks a second. With no pan region it only marks the root dirty.
      /// </summary>
      private void ScrollViewport()
      {
         ResumeAnimation();
         float viewportperscroll = 0.01F;
         switch (GetScrollRegion()) {
            case PanRegion.PanEast:
            {
               _SVGRootElement.viewBox.animVal.x += (_SVGRootElement.viewBox.animVal.width * viewportperscroll);
               System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.PanEast;
               break;
            }
            case PanRegion.PanWest:
            {
               _SVGRootElement.viewBox.animVal.x -= (_SVGRootElement.viewBox.animVal.width * viewportperscroll);
               System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.PanWest;
               break;
            }
            case PanRegion.PanNorth:
            {
               _SVGRootElement.viewBox.animVal.y -= (_SVGRootElement.viewBox.animVal.height * viewportperscroll);
               System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.PanNorth;
               break;
            }
            case PanRegion.PanSouth:
            {
               _SVGRootElement.viewBox.animVal.y += (_SVGRootElement.viewBox.animVal.height * viewportperscroll);
               System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.PanSouth;
               break;
            }
            case PanRegion.PanNorthEast:
            {
               _SVGRootElement.viewBox.animVal.x += (_SVGRootElement.viewBox.animVal.width * viewportperscroll);
               _SVGRootElement.viewBox.animVal.y -= (_SVGRootElement.viewBox.animVal.height * viewportperscroll);
               System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.PanNE;
               break;
            }
            case PanRegion.PanNorthWest:
            {
               _SVGRootElement.viewBox.animVal.y -= (_SVGRootElement.viewBox.animVal.height * viewportperscroll);
               _SVGRootElement.viewBox.animVal.x -= (_SVGRootElement.viewBox.animVal.width * viewportperscroll);
               System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.PanNW;
               break;
            }
            case PanRegion.PanSouthEast:
            {
               _SVGRootElement.viewBox.animVal.y += (_SVGRootElement.viewBox.animVal.height * viewportperscroll);
               _SVGRootElement.viewBox.animVal.x += (_SVGRootElement.viewBox.animVal.width * viewportperscroll);
               System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.PanSE;
               break;
            }
            case PanRegion.PanSouthWest:
            {
               _SVGRootElement.viewBox.animVal.y += (_SVGRootElement.viewBox.animVal.height * viewportperscroll);
               _SVGRootElement.viewBox.animVal.x -= (_SVGRootElement.viewBox.animVal.width * viewportperscroll);
               System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.PanSW;
               break;
            }
            default:
            {
               this.SetDocumentAsDirty();
               break;
            }
         }
      }

      /// <summary>
      /// Adding the root to the dirty list ends the render loop's idle wait and forces a full
      /// repaint; repeated additions are harmless because the loop clears the list.
      /// </summary>
      private void SetDocumentAsDirty()
      {
         if (_SVGDoc != null)
         {             
            _SVGDoc.dirtyElementList.Add(_SVGRootElement);
         }
      }

      /// <summary>
      /// Overloads are chosen by the exception's static type. The general one keeps only the
      /// message and source, the file-not-found one adds the file name and also stores the
      /// exception, and the XML one adds the line number.
      /// </summary>
      private void SetLastError(System.Exception e)
      {
         _lastErrorDesc = e.Message + " " + e.Source + " ";
      }

		private void SetLastError(System.IO.FileNotFoundException e)
		{
			_lastErrorDesc = e.Message + " " + e.Source + " " + e.FileName;
			_lastError = e;
		}

		private void SetLastError(string resID)
		{
		}
		private void SetLastError(XmlException e)
		{
			_lastErrorDesc = e.Message + " " + e.Source + " " + e.LineNumber;
		}

		/// <summary>
		/// Passes the function text and increment unchanged to the root element's timeout
		/// mechanism; a document must already be loaded.
		/// </summary>
		public void setTimeout(string function, long timer_increment)
		{
         SVGDOM.CSVGSVGElement temp = this._SVGDoc.rootElement as SVGDOM.CSVGSVGElement;
         temp.CreateTimeoutEvent(function, timer_increment);
		}

		/// <summary>
		/// Only acts when the captured decimal separator is not "."; for a German culture, for
		/// example, "," is swapped for "." so text such as "1.5" parses as one and a half.
		/// </summary>
		private void SetUICultureToDecimal()
		{
         if (_defaultDecimalString != ".")
         {
            CultureInfo new_culture = new CultureInfo(_cultureInfo.Name);
            new_culture.NumberFormat.NumberDecimalSeparator = ".";
            new_culture.NumberFormat.NumberGroupSeparator   = ",";
            Thread.CurrentThread.CurrentCulture = new_culture;
         }
		}

		/// <summary>
		/// Restores the exact culture object captured at the start of the load.
		/// </summary>
		private void SetUICultureToDefault()
		{
         if (_defaultDecimalString != ".")
         {
            Thread.CurrentThread.CurrentCulture = _cultureInfo;
			}
		}

      /// <summary>
      /// Passes the object to SetData subscribers; with none, nothing happens.
      /// </summary>
      public void SetUserData(Object ob)
      {
			if (SetData != null)
			{
				SetData(ob);
			}
      }

      /// <summary>
      /// Clears the loop flag and wakes the thread, resuming it if it is suspended, so that it
      /// leaves its loop; it is aborted only if it has not ended within a second (Mono can crash
      /// aborting a thread inside drawing, or suspending a running one).
      /// </summary>
      public virtual void StopAnimation()
      {
         // The flag is cleared first, so when the thread is woken below, its loop condition is
         // already false.
         this._bAnimating = false;
         if (AnimateThread1 != null && AnimateThread1.ThreadState != System.Threading.ThreadState.Stopped)
         {
            try
            {
               AnimateResume();
               // Marking the root dirty also ends the idle wait, so the thread reaches its loop
               // check promptly.
               SetDocumentAsDirty();
               if (!AnimateThread1.Join(1000))
                  AnimateThread1.Abort();
               // Cleared so later calls and the animation helpers treat rendering as stopped.
               AnimateThread1 = null;
            }
            catch (System.Exception e)
            {
               AnimateThread1 = null;
               e = e;
            }
         }
      }

      /// <summary>
      /// Used around printing and saving so the render loop does not draw while another thread
      /// paints. If the thread is suspended while holding mutexPaint, NodeAt waits until its
      /// 5-second timeout.
      /// </summary>
      public void SuspendAnimation()
      {
         if (AnimateThread1 != null)
         {
            AnimateThread1.Suspend();
         }
         
      }


		/// <summary>
		/// A navigation request from the document goes through the src setter, which reloads; any
		/// exception is discarded so it never reaches the document's event raiser.
		/// </summary>
		private void SVGDocChanged(XmlElement sender, string url)
		{
         try
         {
            this.src = url;
         }
         catch (System.Exception e)
         {
            e = e;
         }
		}

		/// <summary>
		/// Public SVG-to-client mapping that scales by the viewport size rather than the view box,
		/// then applies currentScale, currentTranslate and a one-pixel offset. While the viewport
		/// matches the control's size both ratios are 1, so a point moves only by the view box
		/// origin and the translation.
		/// </summary>
		public PointF SVGToClient(float X, float Y)
		{
			//Convert SVG coordinates to client
         SVGDOM.ISvgSvgElement element = this._SVGRootElement;
			float X1 = 0;
			float Y1 = 0;

			if (element == null)
				return new PointF();

			float ScaleY = Height / element.viewport.height;
			float ScaleX = Width / element.viewport.width;

			if (ScaleY < ScaleX)
			{
				X1 = (X - element.viewBox.animVal.x) * ScaleY;
				Y1 = (Y - element.viewBox.animVal.y) * ScaleY;
			}
			else
			{
				X1 = (X - element.viewBox.animVal.x) * ScaleX;
				Y1 = (Y - element.viewBox.animVal.y) * ScaleX;
			}

			X1 /= element.currentScale;
			Y1 /= element.currentScale;

			X1 += element.currentTranslate.x;
			Y1 += element.currentTranslate.y;
			return new PointF(X1 + 1, Y1 + 1);
		}

      /// <summary>
      /// Click carries no position, so the last moved-to point is converted and sent. The guard
      /// repeated in these handlers requires events not suspended, a bound root and a created
      /// screen Graphics.
      /// </summary>
      private void SVGViewControl_Click(object sender, System.EventArgs e)
      {
         if (this._SuspendMouseEvents == false && this._SVGRootElement != null && this._g != null)
         {
            _SVGDocumentController.SetMouseClick(ClientToSVG(_savedMouseEventArgs));
            ResumeAnimation();
         }
      }

      /// <summary>
      /// Same as Click, but without waking the render thread.
      /// </summary>
      private void SVGViewControl_DoubleClick(object sender, System.EventArgs e)
      {
         if (this._SuspendMouseEvents == false && this._SVGRootElement != null && this._g != null)
         {
            _SVGDocumentController.SetMouseDoubleClick(ClientToSVG(_savedMouseEventArgs));
         }

      }

      /// <summary>
      /// Starts rendering for a document already loaded before the control was shown; with no
      /// document it returns false and does nothing.
      /// </summary>
      private void SVGViewControl_Load(object sender, System.EventArgs e)
      {
			LoadSVGViewElements(false);
      }

      /// <summary>
      /// The button is saved because Click and hover reuse the saved arguments. A left press with
      /// zoom allowed begins a possible drag, with the end corner one pixel past the last saved
      /// position so the first box is not empty.
      /// </summary>
      private void SVGViewControl_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
      {
         ResumeAnimation();

         if (this._SuspendMouseEvents == false && this._SVGRootElement != null && this._g != null)
         {
				_savedMouseEventArgs.Button = e.Button;
				_SVGDocumentController.SetMouseDown(ClientToSVG(SVGDOM.MouseEventArgsF.FromMouseEventArg(e)));
				if (e.Button == MouseButtons.Left)
				{
               if (this.DisableZoom == false)
               {
                  ISvgZoomAndPan zoom = this._SVGRootElement;
                  if (zoom == null || zoom.zoomAndPan != SVGZoomAndPanType.SVG_ZOOMANDPAN_DISABLE)
                  {
                     this._bMouseDown = true;
                     this._startdragMouseEventArgs = SVGDOM.MouseEventArgsF.FromMouseEventArg(e);

                     this._enddragMouseEventArgs = new MouseEventArgsF(_savedMouseEventArgs.Button, _savedMouseEventArgs.Clicks, _savedMouseEventArgs.X + 1, _savedMouseEventArgs.Y + 1, _savedMouseEventArgs.Delta);
                     System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Hand;
                  }
               }
				}
			}
      }

      /// <summary>
      /// Leaving the control stops edge panning immediately.
      /// </summary>
      private void SVGViewControl_MouseLeave(object sender, System.EventArgs e)
      {
         this.scrollTimer.Enabled = false;
      }

      /// <summary>
      /// Set after a hover event is sent and cleared on every move, so each rest of the pointer
      /// produces at most one hover event.
      /// </summary>
      bool _hoverCalled = false;
      /// <summary>
      /// Updates the drag end while a zoom drag is active, turns edge panning on or off, records
      /// the new position for the timers and click handlers, and forwards the move in SVG
      /// coordinates.
      /// </summary>
      private void SVGViewControl_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
      {
         
         if (this._SuspendMouseEvents == false && this._SVGRootElement != null && this._g != null)
         {
            ResumeAnimation();
            ISvgZoomAndPan zoom = this._SVGRootElement;
            if ((this._bMouseDown && zoom.zoomAndPan != SVGZoomAndPanType.SVG_ZOOMANDPAN_DISABLE) && !this._DisableZoom)
            {
               this._enddragMouseEventArgs = SVGDOM.MouseEventArgsF.FromMouseEventArg(e);

               this._bDraggingMouse = true;
            }

            if (GetScrollRegion() != PanRegion.PanNone)
            {
               if (!_DisablePan && zoom.zoomAndPan != SVGZoomAndPanType.SVG_ZOOMANDPAN_DISABLE)
               {
                  this.scrollTimer.Enabled = true;
               }
            }
            else
            {
               this.scrollTimer.Enabled = false;
            }
            this._savedMouseEventArgs = SVGDOM.MouseEventArgsF.FromMouseEventArg(e);
            _SVGDocumentController.SetMouseMove(ClientToSVG(_savedMouseEventArgs));
            _hoverCalled = false;
         }
      }

      /// <summary>
      /// Forwards the release and ends any drag. A drag under 10 pixels in both directions counts
      /// as a click and returns early. Example: start (100,100) and end (105,130) differ by 30 in
      /// y, so both corners are converted to SVG and the view zooms to that rectangle.
      /// </summary>
      private void SVGViewControl_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
      {
         if (this._SuspendMouseEvents == false && this._SVGRootElement != null && this._g != null)
         {
            _SVGDocumentController.SetMouseUp(ClientToSVG(SVGDOM.MouseEventArgsF.FromMouseEventArg(e)));

				_bMouseDown = false;
				if (_bDraggingMouse)
				{
					_bDraggingMouse = false;
               MouseEventArgsF localmouseSvgEndDrag = this.ClientToSVG(this._enddragMouseEventArgs);

					MouseEventArgsF localmouseSvg = this.ClientToSVG(this._startdragMouseEventArgs);
               
               if (System.Math.Abs((float)(_enddragMouseEventArgs.X - _startdragMouseEventArgs.X)) < 10 && System.Math.Abs((float)(_enddragMouseEventArgs.Y - _startdragMouseEventArgs.Y)) < 10)
               {
                  return ;
               }

               this.ZoomIn(localmouseSvg.X, localmouseSvg.Y, localmouseSvgEndDrag.X - localmouseSvg.X, localmouseSvgEndDrag.Y - localmouseSvg.Y);
               _enddragMouseEventArgs.X = 0;
               _startdragMouseEventArgs.X = 0;
               _enddragMouseEventArgs.Y = 0;
               _startdragMouseEventArgs.Y = 0;

				}
				System.Windows.Forms.Cursor.Current = this.Cursor;
            SetDocumentAsDirty();
         }
      }

      private void SVGViewControl_MouseWheel(object sender, System.Windows.Forms.MouseEventArgs e)
      {
      }

      /// <summary>
      /// After the first load, a resize stops rendering, resets the recorded size and rebinds,
      /// giving a new viewport and canvas at the new size. It is skipped while PrintPage is
      /// resizing the control.
      /// </summary>
      private void SVGViewControl_SizeChanged(object sender, System.EventArgs e)
      {
         
         if (this._g != null && this.AnimateThread1 != null && this._bPrinting == false)
         {
            this.StopAnimation();
            _origionalHeight = -1;
            _origionalWidth = -1;
            LoadSVGViewElements(false);
         }
      }

		/// <summary>
		/// Runs every 500 ms. When the pointer has not moved since the previous tick and no hover
		/// has been sent for this rest, one mouse-over event is sent. A pointer that stops
		/// therefore gets its hover 500 to 1000 ms later.
		/// </summary>
		private void timer_Tick(object sender, System.EventArgs e)
		{
			if (_savedMouseEventArgs != null && _hoverMouseEventArgs != null)
			{
				if (_savedMouseEventArgs.X == _hoverMouseEventArgs.X && _savedMouseEventArgs.Y == _hoverMouseEventArgs.Y)
				{
					if (_hoverCalled == true)
					{
						return;
					}
					if (_SuspendMouseEvents == true)
					{
						return;
					}
					if (_SVGRootElement == null || this._g == null)
					{
						return;
					}
					if (_SVGDocumentController != null)
					{
						_SVGDocumentController.SetMouseOver(ClientToSVG(this._savedMouseEventArgs));
					}
					_hoverCalled = true;
				}
				_hoverMouseEventArgs = _savedMouseEventArgs;
			}
		}

      /// <summary>
      /// Shows the loaded document in a modal source viewer titled with its base URI; with no
      /// document, nothing happens.
      /// </summary>
      public void ViewSource()
      {
            if (_SVGDoc != null)
            {
               ViewSourceForm vsf = new ViewSourceForm();
               vsf.document = _SVGDoc;
               vsf.Text = _SVGDoc.BaseURI;
               vsf.ShowDialog();
               vsf.FileName = _SRC;
            }
      }

      /// <summary>
      /// Pushes the current view box onto the zoom stack, then sets the new one while the render
      /// thread is suspended and raises Zoom. With no render thread only the dirty mark is made,
      /// and the stack is not touched.
      /// </summary>
      public void ZoomIn(float x, float y, float width, float height)
      {
         if (this.AnimateThread1 != null)
         {
            try
            {
               AnimateThread1.Suspend();
            }
            catch (System.Exception e)
            {
               e = e;
            }
            _zoomRectangles.Add(new RectangleF(_SVGRootElement.viewBox.animVal.x, _SVGRootElement.viewBox.animVal.y, _SVGRootElement.viewBox.animVal.width, _SVGRootElement.viewBox.animVal.height));
            
            _SVGRootElement.viewBox.animVal.width = width;
            _SVGRootElement.viewBox.animVal.height = height;
            _SVGRootElement.viewBox.animVal.x = x;
            _SVGRootElement.viewBox.animVal.y = y;

            if (this.Zoom != null)
            {
               Zoom(new RectangleF(x,y,width,height));
            }
            try {
               AnimateThread1.Resume();
            }
            catch (System.Exception e)
            {
               e = e;
            }

         }

         SetDocumentAsDirty();
      }

      /// <summary>
      /// Pops the most recent view box; with an empty stack it returns to the recorded original
      /// instead.
      /// </summary>
      public void ZoomOut()
      {
			if (_zoomRectangles.Count == 0)
			{
            InternalZoomOut(_origionalViewBoxX , _origionalViewBoxY , _origionalViewBoxWidth , _origionalViewBoxHeight);
				this.Invalidate();
				return;
			}

			int LastItem = _zoomRectangles.Count - 1;
         RectangleF rect = (RectangleF)_zoomRectangles[LastItem];
         InternalZoomOut(rect.X, rect.Y, rect.Width, rect.Height);

         _zoomRectangles.RemoveAt(LastItem);
         this.Invalidate();

      }

      /// <summary>
      /// Stored for future threads and applied at once to a running one.
      /// </summary>
      public System.Threading.ThreadPriority AnimateThreadPriority
		{
			get
			{
				return _AnimateThreadPriority;
			}
			set
			{
				_AnimateThreadPriority = value;
				if (AnimateThread1 != null)
				{
					AnimateThread1.Priority = _AnimateThreadPriority;
				}
			}
		}

      public bool DisableMouseWheel
      {
         get
         {
            return this._DisableMouseWheel;
         }
         set
         {
            this._DisableMouseWheel = value;
         }
      }

      public bool DisablePan
      {
         get
         {
            return this._DisablePan;
         }
         set
         {
            this._DisablePan = value;
         }
      }

      public bool DisableZoom
      {
         get
         {
            return this._DisableZoom;
         }
         set
         {
            this._DisableZoom = value;
         }
      }

      public ISvgDocument Document
      {
         get
         {
            return _SVGDoc;
         }
      }

      public System.Boolean EnableDotNetScript
      {
         get
         {
            return _EnableDotNetScript;
         }
         set
         {
            _EnableDotNetScript = value;
         }
      }

      public System.Boolean EnableJScriptScript
      {
         get
         {
            return _EnableJScriptScript;
         }
         set
         {
            _EnableJScriptScript = value;
         }
      }

      /// <summary>
      /// Backed directly by the "View Source" menu item's visibility.
      /// </summary>
      public System.Boolean EnableViewSoure
      {
         get
         {
            return menuViewSource.Visible;
         }
         set
         {
            menuViewSource.Visible = value;
         }
      }


      /// <summary>
      /// Report the control's current pixel size.
      /// </summary>
      public long InnerHeight
      {
         get
         {
            return this.Height;
         }
      }

      public long InnerWidth
      {
         get
         {
            return this.Width;
         }
      }

      /// <summary>
      /// When true, the render thread neither waits for a parent nor does its idle wait, and a
      /// successful src load reverts code-access overrides.
      /// </summary>
      public bool IsInternetExplorer
      {
         get
         {
            return this._IsInternetExplorer;
         }
         set
         {
            this._IsInternetExplorer = value;
         }
      }

		private int _page;
      /// <summary>
      /// Zero-based index into the pageSet's page elements. Setting it points the pageSet's
      /// reference at that page's Id and repaints. It does nothing while there is no pageSet.
      /// </summary>
      public int Page
      {
         get
         {
            return _page;
         }
         set
         {
            if (_pageSet != null)
            {
					_page = value;
					XmlNodeList NodeList = _pageSet.GetElementsByTagName("page");
				    if (NodeList.Count > 0)
					{
					   SVGDOM.ISvgPageElement page = NodeList[_page] as SVGDOM.ISvgPageElement;
						if (page != null)
						{
							_pageSet.Ref.animVal = page.Id;
							this.Invalidate();
						}
					}
            }
         }
      }

		/// <summary>
		/// The proxy properties store the value and push it to the current document; later
		/// documents get it in LoadSVGDocument.
		/// </summary>
		public string proxyPassword
		{
			get
			{
				return _proxyPassword;
			}
			set
			{
            _proxyPassword = value;

            if (_SVGDoc != null)
            {
               _SVGDoc.proxyPassword = _proxyPassword;
            }
			}
		}

		public string proxyUrl
		{
			get
			{
				return _proxyUrl;
			}
			set
			{
            _proxyUrl = value;
            if (_SVGDoc != null)
            {
               _SVGDoc.proxyUrl = _proxyUrl;
            }
			}
		}

		public string proxyUserName
		{
			get
			{
				return _proxyUserName;
			}
			set
			{
            _proxyUserName = value;
            if (_SVGDoc != null)
            {
               _SVGDoc.proxyUserName = _proxyUserName;
            }
			}
		}

		/// <summary>
		/// Kept as SVGServerSide keeps it: only a value holding the key text is stored.
		/// </summary>
		public string License
		{
			get { return _license; }
			set
			{
				// Any other value is ignored and the previous one kept.
				if(value.IndexOf("YOUR-LICENSE-KEY") != -1)
					_license = value;
			}
		}

      /// <summary>
      /// Read by the render loop on every idle pass, so a change takes effect without reloading.
      /// </summary>
      public int RefreshRate
      {
         get
         {
            return _RefreshRate;
         }
         set
         {
            _RefreshRate = value;
         }
      }

		/// <summary>
		/// Stored for future documents and pushed to the current one.
		/// </summary>
		public long SecurityLevel
		{
			get
			{
				return _SecurityLevel;
			}
			set
			{
				_SecurityLevel = value;

            if (this._SVGDoc != null)
            {
               this._SVGDoc.SecurityLevel = this._SecurityLevel;
            }
			}
		}

		/// <summary>
		/// Assigning a non-empty value outside design mode loads it at once. SRCChanging handlers
		/// may cancel through the ref flag, although _SRC already holds the new value. On success
		/// the setter wakes rendering, raises SRCChanged with handler exceptions swallowed, and
		/// takes focus. An empty string is only stored.
		/// </summary>
		public string src
		{
			get
			{
				return _SRC;
			}
			set
			{
				_SRC = value;

				if (!DesignMode)
				{
					if (_SRC.Length != 0)
					{
                  bool pcancel = false;
                  if (this.SRCChanging != null)
                  {
                     this.SRCChanging(_SRC, ref pcancel);
                  }
                  if (!pcancel)
                  {
						if (LoadSVGDocument(_SRC, true))
						{
                     this.ResumeAnimation();
                     try
                     {
                        if (SRCChanged != null)
                        {
                           SRCChanged(_SRC);
                        }
                     }
                     catch(System.Exception)
                     {           

                     }
							try
							{
								if (this.IsInternetExplorer)
								{
									// RevertAll removes any Assert, Deny or PermitOnly override on
									// the current stack frame.
									System.Security.CodeAccessPermission.RevertAll();
								}
							}
							catch(System.Exception)
							{
							}
							this.Focus();
						}
					}
				}
			}

		}
		}

		/// <summary>
		/// Loads XML text with no design-mode check. SRCXMLChanging handlers may cancel. A failed
		/// load throws so that the resume and SRCXMLChanged steps are skipped; every exception is
		/// swallowed, and focus is taken either way.
		/// </summary>
		public string srcXML
		{
			get
			{
				return _SRCXML;
			}
			set
			{
				_SRCXML = value;
				if (_SRCXML.Length != 0)
				{
               bool pcancel = false;
               if(this.SRCXMLChanging != null)
               {
                  this.SRCXMLChanging(_SRCXML, ref pcancel);
               }
               if (pcancel == false)
               {
                  try
						{
						if (LoadSVGDocument((_SRCXML), false) == false)
						{
							throw this._lastError;
						}
                  ResumeAnimation();
                  try
                  {
                     if (SRCXMLChanged != null)
                     {
                        SRCXMLChanged(_SRCXML);
                     }
                  }
                  catch(System.Exception)
                  {           

                  }

						}
						catch(System.Exception)
						{
						}
                  this.Focus();

					}
				}
			}

		}


      /// <summary>
      /// When true, click, double-click, move, down, up and hover are not forwarded, though
      /// MouseDown still wakes the render thread.
      /// </summary>
      public bool SuspendMouseEvents
      {    
         get
         {    
            return this._SuspendMouseEvents;
         } 
      
         set
         {  
            this._SuspendMouseEvents = value;
         }
      }

      /// <summary>
      /// Same document as the Document property.
      /// </summary>
      public ISvgDocument SVGDocument
      {
         get
         {
            return _SVGDoc;
         }
      }

      /// <summary>
      /// Null is stored as an empty string; the value is used only when the next document is
      /// created.
      /// </summary>
      public System.String XslTransform
      {
         get
         {
            return _xslTransform;
         }
         set
         {
				if (value == null)
				{
					_xslTransform = "";
					return;
				}
            _xslTransform = value;
         }
      }


   }
}
