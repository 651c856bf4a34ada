/*
 * Represents an svg element of the document tree. It parses its own geometry attributes (x, y,
 * width, height, viewBox, preserveAspectRatio, zoomAndPan) into base values, copies them into
 * animated values on Reset, and in OnDraw turns them into a GDI+ transform stack before drawing
 * its subtree. It also compiles the document's JScript blocks into a ScriptHost object held by the
 * owning CSVGDocument. Script functions are invoked by name through reflection, both for events
 * and for repeating timeouts, and the timeouts are polled each time OnDraw runs. Mouse input
 * enters through the SetMouse methods, is hit-tested across child nodes, and is reported both
 * through this element's events and to the shape that was hit.
 */
namespace SVGDOM {
    using System;
    using System.CodeDom.Compiler;
    using System.Collections;
    using System.Collections.Specialized;
    using System.IO;
    using System.Reflection;
    using System.Windows.Forms;
    using System.Xml;
    using DOM;
    using System.Drawing;
    using System.Drawing.Drawing2D;

    using ICodeCompiler = System.CodeDom.Compiler.ICodeCompiler;
    using SVGDOM.Extended;
    using SVGDOM.Internal;

    internal class CSVGSVGElement : CSVGLocatableObject, ISvgSvgElement, SVGDOM.Internal.SVGDocumentController, MouseEvents, SupportsMouseEvents
    {
        #region Class Member Declarations
        /// <summary>
        /// Exposed only through BubbleEvents; the constructor sets it to true.
        /// </summary>
        private bool _BubbleEvents;
        /// <summary>
        /// Zoom factor that OnDraw applies after the viewBox fit; 1 means no extra zoom. It is also
        /// reachable through the currentScale property.
        /// </summary>
        public float _currentScale;
        /// <summary>
        /// Pan offset that OnDraw applies together with currentScale; because Graphics transforms
        /// prepend, the offset is multiplied by currentScale.
        /// </summary>
        private ISvgPoint _currentTranslate;
        private ISvgAnimatedLength _height;
        
        private bool animationPaused;
        /// <summary>
        /// Starting value until SetScreenResolution replaces it with pixels per millimetre.
        /// </summary>
        private float _pixelUnitToMillimeterX = 72;
        private float _pixelUnitToMillimeterY = 72;
        
        private CSVGAnimatedPreserveAspectRatio _preserveAspectRatio;
        /// <summary>
        /// Zero until SetScreenResolution sets it from the DPI.
        /// </summary>
        private float _screenPixelToMillimeterX;
        private float _screenPixelToMillimeterY;
        /// <summary>
        /// Tick count that getCurrentTime measures from; set at construction, after each attribute
        /// this class parses, and by setCurrentTime.
        /// </summary>
        private long _startTime;
        /// <summary>
        /// Pending repeating script calls keyed by their call string; null until the first
        /// CreateTimeoutEvent, and dropped again by forceRedraw.
        /// </summary>
        private Hashtable _timeOutEvents;

        /// <summary>
        /// One repeating script call: the call string to run, its interval in milliseconds and the
        /// tick count of its last firing. Being a struct, a changed copy must be stored back into
        /// the table.
        /// </summary>
        private struct timeoutEvent
        {
            public string function;
            public long timer_increment;
            public long startTime;
        }

        /// <summary>
        /// Set through useCurrentView, whose setter copies base values into animated values.
        /// </summary>
        private bool _useCurrentView;
        
        private ISvgAnimatedRect _viewBox;
        /// <summary>
        /// Pixel area of this element; OnDraw fills it from width and height, and Reset uses its
        /// size as the default viewBox and the default width and height.
        /// </summary>
        private ISvgRect _viewport;
        private ISvgAnimatedLength _width;
        private ISvgAnimatedLength _x;
        private ISvgAnimatedLength _y;
        /// <summary>
        /// Changed by the zoomAndPan and enableZoomAndPanControls attributes and by the zoomAndPan
        /// property.
        /// </summary>
        private SVGZoomAndPanType _zoomAndPan;
        #endregion

        #region Constructor and Initialize

        /// <summary>
        /// Sets up the default drawing state held in the internal draw fields (black brush and pen,
        /// 12-point Arial, vertically centred text), an identity zoom and pan, and the animation
        /// clock. When the document has no root element yet, a black fill is loaded into the CSS
        /// property storage, so an element created before the document has a root gets black as its
        /// default fill.
        /// </summary>
        public CSVGSVGElement(string prefix, string localName, string namespaceURI, XmlDocument doc)
            : base(prefix, localName, namespaceURI, doc)
        {
            // Starting the clock here gives getCurrentTime a reference point before any attribute
            // is parsed.
            _startTime = Environment.TickCount;

            currentBrush = new SolidBrush(Color.Black);
            currentPen = new Pen(Color.Black);
            currentTextPosition = new PointF(0, 0);
            currentFont = new Font("Arial", 12);
            stringformat = new StringFormat();
            
            _viewport = new CSVGRect();
            // Repeats the field initializers; SetScreenResolution later overrides both values.
            _pixelUnitToMillimeterY = 72;
            _pixelUnitToMillimeterX = 72;
            _BubbleEvents = true;
            _currentScale = 1.0f;
            _currentTranslate = new CSVGPoint();
            _currentTranslate.x = 0.0f;
            _currentTranslate.y = 0.0f;

            stringformat.LineAlignment = StringAlignment.Center;

            if (((ISvgDocument)doc).rootElement == null)
            {
                LoadValues("fill", "black", ref _cssPropertyBitFlag,
                           _cssPropertyHashTable);
            }
        }


        #endregion

        #region ISvgSvgElement Members

        /// <summary>
        /// Reports the flag set by pauseAnimations and cleared by unpauseAnimations.
        /// </summary>
        public bool animationsPaused()
        {
            return animationPaused;
        }

        public bool checkEnclosure(ISvgElement element, ISvgRect rect)
        {
            throw new Exception("Not Implemented Yet");
        }

        public bool checkIntersection(ISvgElement element, ISvgRect rect)
        {
            throw new Exception("Not Implemented Yet");
        }

        /// <summary>
        /// Maps a point through currentScale and currentTranslate. Matrix.Translate prepends by
        /// default, so the point is translated first and then scaled: with scale 2 and translate
        /// (10, 5), the point (1, 1) becomes (22, 12). The result overwrites pt.
        /// </summary>
        private void ClientToSVG(ref PointF pt)
        {
            Matrix matrix = new Matrix();

            matrix.Scale(currentScale, currentScale);
            matrix.Translate(currentTranslate.x, currentTranslate.y);
            PointF[] points = new PointF[1];
            points[0].X = pt.X;
            points[0].Y = pt.Y;
            matrix.TransformPoints(points);
            pt = points[0];
        }

        /// <summary>
        /// Compiles script source into a library assembly with the given provider. The assembly is
        /// kept in memory, except when the hosting view reports Internet Explorer, where it is
        /// written to a file instead. The document window is expected to be an SVGViewControl.
        /// Compiler errors come back in the CompilerResults rather than as exceptions.
        /// </summary>
        internal CompilerResults CompileScript( 
            string Source,
            CodeDomProvider Provider)
        {
            ICodeCompiler _scriptCompiler = Provider.CreateCompiler();
            CompilerParameters _param = new CompilerParameters();
            SVGVIEW.SVGViewControl view = ((CSVGDocument) OwnerDocument).window as SVGVIEW.SVGViewControl;
 
            _param.GenerateExecutable = false;

            if (view.IsInternetExplorer)
            {
                _param.GenerateInMemory = false;
            }
            else
            {
                _param.GenerateInMemory = true;
            }
            _param.IncludeDebugInformation = false;
            _param.ReferencedAssemblies.Add("mscorlib.dll");
            _param.ReferencedAssemblies.Add("System.Windows.Forms.dll");
            _param.ReferencedAssemblies.Add("System.Data.dll");
            _param.ReferencedAssemblies.Add("System.Xml.dll");
            // Location of the assembly containing this class, passed as a reference so compiled
            // scripts can bind to its types, such as those imported by the ScriptHost wrapper.
            string returnpath = typeof(CSVGSVGElement).Assembly.Location;
            _param.ReferencedAssemblies.Add(returnpath);
            CompilerResults _result = _scriptCompiler.CompileAssemblyFromSource(_param, Source);
            _param = null;
            return _result;
        }

        public ISvgAngle createSVGAngle()
        {
            throw new Exception("Not Implemented Yet");
        }

        public ISvgLength createSVGLength()
        {
            // New length with unknown orientation, owned by this element.
            return new CSVGLength(this, SVGOrientation.SVG_ORIENTATION_UNKNOWN);
        }

        public ISvgMatrix createSVGMatrix()
        {
            return new CSVGMatrix();
        }

        public ISvgNumber createSVGNumber()
        {
            throw new Exception("Not Implemented Yet");
        }

        public ISvgPoint createSVGPoint()
        {
            return new CSVGPoint();
        }

        public ISvgRect createSVGRect()
        {
            return new CSVGRect();
        }

        public ISvgTransform createSVGTransform()
        {
            return new CSVGTransform();
        }

        /// <summary>
        /// Copies the six coefficients a through f into a fresh transform; only the values are
        /// taken, so later changes to the source matrix do not affect the result.
        /// </summary>
        public ISvgTransform createSVGTransformFromMatrix(ISvgMatrix matrix)
        {
            CSVGTransform trans = new CSVGTransform();
            trans.matrix.a = matrix.a;
            trans.matrix.b = matrix.b;
            trans.matrix.c = matrix.c;
            trans.matrix.d = matrix.d;
            trans.matrix.e = matrix.e;
            trans.matrix.f = matrix.f;
            return trans;
        }

        /// <summary>
        /// Registers a repeating script call that FireTimeoutEvents runs every timer_increment
        /// milliseconds, counting from now. A call such as "step()" with 100 becomes an entry that
        /// first fires once more than 100 ms have passed.
        /// </summary>
        internal void CreateTimeoutEvent(string function, long timer_increment)
        {
            // Created lazily, so documents without timeouts keep the table null and
            // FireTimeoutEvents returns at once.
            if (_timeOutEvents == null) _timeOutEvents = new Hashtable();

            timeoutEvent te;
            if (_timeOutEvents[function] == null) te = new timeoutEvent();
            else te = (timeoutEvent)_timeOutEvents[function];

            te.function = function;
            te.timer_increment = timer_increment;
            te.startTime = Environment.TickCount;
            // Only a call string not yet present is added, so the table keeps one entry per call
            // string.
            if (!_timeOutEvents.Contains(te.function))
                _timeOutEvents.Add(te.function, te);
        }

        public void deselectAll()
        {
            throw new Exception("Not Implemented Yet");
        }

        /// <summary>
        /// This will make sure all of the string parameters in addEventListener is formatted with quotes
        /// </summary>
        private void DoEventListenerHack(ref string SourceCode)
        {
            // Scans for each .addEventListener call and wraps its second argument in double
            // quotes, inserting one quote just after the first comma and one just before the next
            // comma. For example el.addEventListener("click",doIt,false) becomes
            // el.addEventListener("click","doIt",false), so the handler name is passed as a
            // string. A space after the first comma ends up inside the quotes.
            int indx = 0;
            char chr;

            // indx is left on the comma that follows the closing quote, so the next IndexOf starts
            // past the call already handled.
            while( (indx = SourceCode.IndexOf(".addEventListener", indx)) != -1)
            {
                chr = SourceCode[indx];
                while( chr != ',' )
                {
                    indx++;
                    chr = SourceCode[indx];
                }
                // ++indx moves past the comma, so the opening quote lands at the start of the
                // second argument.
                SourceCode = SourceCode.Insert(++indx, "\"");
                // Steps over the inserted quote and the argument's first character before looking
                // for the closing comma.
                indx += 2;
                chr = SourceCode[indx];
                while (chr != ',')
                {
                    indx++;
                    chr = SourceCode[indx];
                }
                // The closing quote goes before the comma; the post-increment leaves indx on that
                // comma.
                SourceCode = SourceCode.Insert(indx++, "\"");
            }

            // Same rewrite for .removeEventListener, searching again from the beginning of the
            // already modified source.
            indx = 0;
            while ((indx = SourceCode.IndexOf(".removeEventListener", indx)) != -1)
            {
                chr = SourceCode[indx];
                while (chr != ',')
                {
                    indx++;
                    chr = SourceCode[indx];
                }
                SourceCode = SourceCode.Insert(++indx, "\"");
                indx += 2;
                chr = SourceCode[indx];
                while (chr != ',')
                {
                    indx++;
                    chr = SourceCode[indx];
                }
                SourceCode = SourceCode.Insert(indx++, "\"");
            }

        }

        /// <summary>
        /// Runs each non-empty call string of the collection in order; a null collection does
        /// nothing.
        /// </summary>
        protected override void FireStringEvent(object sender, StringCollection eventString)
        {
            if (eventString == null) return;
            
            foreach(string value in eventString)
            {
                if(value.Length > 0) FireStringEvent(sender, value);
            }
        }

        /// <summary>
        /// Turns a call string such as "move(evt, 'left')" into a reflection call on the script
        /// host. The name before the first parenthesis is the method; all parentheses and single
        /// quotes are stripped from the rest, and the remainder is split on commas. An argument
        /// that trims to evt becomes an Event whose target is sender; the others are passed as
        /// trimmed strings, so the example calls move(Event, "left"). Without a host nothing
        /// happens, and a call that throws is reported in a message box instead of propagating.
        /// </summary>
        protected void FireStringEvent(object sender, string eventString)
        {
            int index = 0;
            Event evt = new Event();
            evt.target = sender;

            index = eventString.IndexOf('(');
            string scriptFunction = eventString.Substring(0, index);
            string scriptParameters = eventString.Substring(index).Replace("(", "").Replace(")", "").Replace("'", "");
            // An empty argument list such as "init()" leaves scriptParms null, so InvokeMember
            // receives no arguments rather than one empty string.
            string[] scriptParms = scriptParameters.Length == 0 ? null : scriptParameters.Split(',');

            if (ScriptHost != null)
            {
                Type scriptHost = ScriptHost.GetType();
                object[] parm = null;
                if (scriptParms != null) parm = new object[scriptParms.Length];
                if (parm != null)
                {
                    for (int i = 0; i < scriptParms.Length; i++)
                    {
                        if (scriptParms[i].Trim() == "evt")
                        {
                            parm[i] = evt;
                        }
                        else
                        {
                            parm[i] = scriptParms[i].Trim();
                        }
                    }
                }

                try
                {
                    // Binds by name on the compiled ScriptHost type; a missing method or an
                    // argument mismatch throws inside the try and is caught below.
                    scriptHost.InvokeMember(scriptFunction,
                        BindingFlags.InvokeMethod, null, ScriptHost, parm);
                }
                catch (Exception ex)
                {
                    MessageBox.Show("Exception Thrown in Script Call:" + eventString + " failed\n",
                        "User Script Error - SVGViewPlus");
                    string msg = ex.Message;
                    return;
                }

            }
        }

        /// <summary>
        /// Runs every timeout whose interval has passed and restarts that interval from now, so
        /// entries repeat until forceRedraw drops the table. Whenever a table exists, this element
        /// is also added to the document's dirty list. Example: with interval 500, last start 1000
        /// and TickCount 1600, 600 &gt; 500, so the call runs and the start becomes 1600.
        /// </summary>
        internal void FireTimeoutEvents()
        {            
            if (_timeOutEvents == null) return;

            ((CSVGDocument)OwnerDocument).dirtyElementList.Add(this);

            Hashtable events = _timeOutEvents;
            timeoutEvent te;
            // Iterates a copy of the keys, because entries are written back below and script calls
            // may register new timeouts during the loop.
            foreach( object key in new ArrayList(events.Keys))
            {
                te = (timeoutEvent) events[key];
                // The comparison is strictly greater, so an interval of 0 fires once at least one
                // millisecond has passed.
                if (Environment.TickCount - te.startTime > te.timer_increment)
                {
                    te.startTime = Environment.TickCount;
                    // te is a changed struct copy, so it must be stored back or the new start time
                    // would be lost.
                    events[key] = te;
                    FireStringEvent(this, te.function);
                }
            }
        }

        /// <summary>
        /// Discards pending timeouts, compiles scripts if no script host exists yet, and resets
        /// every animated value to its base value through Reset.
        /// </summary>
        public void forceRedraw()
        {
            _timeOutEvents = null;
            ResetScript();
            Reset();
        }

        /// <summary>
        /// Seconds since _startTime: 2500 elapsed ticks give 2.5.
        /// </summary>
        public float getCurrentTime()
        {
            return (Environment.TickCount - _startTime)/1000.0f;
        }

        public XmlElement getElementById(string elementId)
        {
            return this.OwnerDocument.GetElementById(elementId);
        }



        public XmlNodeList getEnclosureList(ISvgRect rect, ISvgElement referenceElement)
        {
            throw new Exception("Not Implemented Yet");
        }

        public XmlNodeList getIntersectionList(ISvgRect rect, ISvgElement referenceElement)
        {
            throw new Exception("Not Implemented Yet");
        }

        /// <summary>
        /// Narrowed to int; the value comes from Environment.TickCount, which is an int.
        /// </summary>
        internal int getStartTime()
        {
            return (int)_startTime;            
        }
        internal void Initialize()
        {
        }

        /// <summary>
        /// Parses one attribute of this element into base values: lengths are created with the X or
        /// Y orientation of their axis, viewBox takes four numbers, and the zoom settings map to
        /// SVGZoomAndPanType. Unknown names go to the base class, which also decides their result.
        /// Any exception during parsing is kept in LastException and reported as
        /// SVGResult.Exception instead of being thrown.
        /// </summary>
        internal override SVGResult LoadSVGElementFromXMLNode(string attrName, string attrValue)
        {

            SVGResult retVal;

            try
            {
                switch (attrName)
                {
                    case "x":
                        _x = new CSVGAnimatedLength(this,
                                                    SVGOrientation.
                                                        SVG_ORIENTATION_X);
                        _x.baseVal.valueAsString = attrValue;
                        break;
                    case "y":
                        _y = new CSVGAnimatedLength(this,
                                                    SVGOrientation.
                                                        SVG_ORIENTATION_Y);
                        _y.baseVal.valueAsString = attrValue;
                        break;
                    case "width":
                        _width = new CSVGAnimatedLength(this,
                                                        SVGOrientation.
                                                            SVG_ORIENTATION_X);
                        _width.baseVal.valueAsString = attrValue;
                        break;
                    case "height":
                        _height = new CSVGAnimatedLength(this,
                                                         SVGOrientation.
                                                             SVG_ORIENTATION_Y);
                        _height.baseVal.valueAsString = attrValue;
                        break;
                    // Each call replaces the viewBox object, so only the last viewBox value
                    // counts.
                    case "viewBox":
                        _viewBox = new CSVGAnimatedRect();
                        StringCollection coordNums =
                            CSVGParse.StringListFromString(attrValue);
                        // Four values such as "0 0 100 50" fill x, y, width and height; any other
                        // count falls back to the origin and the current viewport size.
                        if (coordNums.Count == 4)
                        {
                            // Parsed with the invariant culture, so "0.5" reads the same whatever
                            // the system locale.
                            _viewBox.baseVal.x = Convert.ToSingle(coordNums[0], System.Globalization.CultureInfo.InvariantCulture);
                            _viewBox.baseVal.y = Convert.ToSingle(coordNums[1], System.Globalization.CultureInfo.InvariantCulture);
                            _viewBox.baseVal.width = Convert.ToSingle(coordNums[2], System.Globalization.CultureInfo.InvariantCulture);
                            _viewBox.baseVal.height = Convert.ToSingle(coordNums[3], System.Globalization.CultureInfo.InvariantCulture);
                            // A parsed NaN is stored as 0.
                            if (float.IsNaN(_viewBox.baseVal.x)) _viewBox.baseVal.x = 0;
                            if (float.IsNaN(_viewBox.baseVal.y)) _viewBox.baseVal.y = 0;
                            if (float.IsNaN(_viewBox.baseVal.width)) _viewBox.baseVal.width = 0;
                            if (float.IsNaN(_viewBox.baseVal.height)) _viewBox.baseVal.height = 0;
                        }
                        else
                        {
                            _viewBox.baseVal.x = 0;
                            _viewBox.baseVal.y = 0;
                            _viewBox.baseVal.width = _viewport.width;
                            _viewBox.baseVal.height = _viewport.height;
                        }
                        break;
                    case "preserveAspectRatio":
                        SetAspectRatio(attrValue);
                        break;
                    // Only an exact "true" or "false" changes the setting; other values leave it
                    // as it was.
                    case "enableZoomAndPanControls":
                        if (attrValue == "true")
                        {
                            _zoomAndPan = SVGZoomAndPanType.SVG_ZOOMANDPAN_MAGNIFY;
                        }
                        else if (attrValue == "false")
                        {
                            _zoomAndPan = SVGZoomAndPanType.SVG_ZOOMANDPAN_DISABLE;
                        }
                        break;
                    case "zoomAndPan":
                        // Both enable and magnify turn zooming on; any other value, including
                        // disable, turns it off.
                        if (attrValue == "enable" || attrValue == "magnify")
                        {
                            _zoomAndPan = SVGZoomAndPanType.SVG_ZOOMANDPAN_MAGNIFY;
                        }
                        else
                        {
                            _zoomAndPan = SVGZoomAndPanType.SVG_ZOOMANDPAN_DISABLE;
                        }
                        break;
                    default:
                        // Returns directly, so the clock restart below applies only to attributes
                        // handled here.
                        return base.LoadSVGElementFromXMLNode(attrName, attrValue);
                }
            }
            catch (Exception e)
            {
                LastException = e;
                return SVGResult.Exception;
            }

            // Restarts the animation clock after each attribute handled here, so getCurrentTime
            // counts from the last one parsed.
            _startTime = Environment.TickCount;

                return SVGResult.OK;
        }

        /// <summary>
        /// Applies an attribute change to the animated values and leaves the base values for Reset
        /// to restore. The base class sees the change first. The x, y, width, height and viewBox
        /// cases assume their animated objects exist, which Reset ensures. Names not listed are
        /// ignored here, and the method always returns true.
        /// </summary>
        internal override bool LoadValueOnNodeChange(string attributeName, string attributeValue)
        {
            base.LoadValueOnNodeChange(attributeName, attributeValue);           
            StringCollection coordNums;
            switch (attributeName)
            {
                case "x":
                    _x.animVal.valueAsString = attributeValue;
                    break;
                case "y":
                    _y.animVal.valueAsString = attributeValue;
                    break;
                case "width":
                    _width.animVal.valueAsString = attributeValue;
                    break;
                case "height":
                    _height.animVal.valueAsString = attributeValue;
                    break;
                case "viewBox":
                    // Unlike parsing, a list without exactly four numbers leaves the current
                    // animated viewBox unchanged.
                    coordNums = CSVGParse.StringListFromString(attributeValue);
                    if (coordNums.Count == 4)
                    {
                        _viewBox.animVal.x = Convert.ToSingle(coordNums[0], System.Globalization.CultureInfo.InvariantCulture);
                        _viewBox.animVal.y = Convert.ToSingle(coordNums[1], System.Globalization.CultureInfo.InvariantCulture);
                        _viewBox.animVal.width = Convert.ToSingle(coordNums[2], System.Globalization.CultureInfo.InvariantCulture);
                        _viewBox.animVal.height = Convert.ToSingle(coordNums[3], System.Globalization.CultureInfo.InvariantCulture);
                        if (float.IsNaN(_viewBox.animVal.x)) _viewBox.animVal.x = 0;
                        if (float.IsNaN(_viewBox.animVal.y)) _viewBox.animVal.y = 0;
                        if (float.IsNaN(_viewBox.animVal.width)) _viewBox.animVal.width = 0;
                        if (float.IsNaN(_viewBox.animVal.height)) _viewBox.animVal.height = 0;
                    }
                    break;
                case "preserveAspectRatio":
                    // SetAspectRatio writes the base values of a fresh object; they reach the
                    // animated values only on the next Reset.
                    SetAspectRatio(attributeValue);
                    break;
                case "enableZoomAndPanControls":
                    if (attributeValue == "true")
                    {
                        _zoomAndPan = SVGZoomAndPanType.SVG_ZOOMANDPAN_MAGNIFY;
                    }
                    else if (attributeValue == "false")
                    {
                        _zoomAndPan = SVGZoomAndPanType.SVG_ZOOMANDPAN_DISABLE;
                    }
                    break;
                case "zoomAndPan":
                    if (attributeValue == "enable" || attributeValue == "magnify")
                    {
                        _zoomAndPan = SVGZoomAndPanType.SVG_ZOOMANDPAN_MAGNIFY;
                    }
                    else
                    {
                        _zoomAndPan = SVGZoomAndPanType.SVG_ZOOMANDPAN_DISABLE;
                    }
                    break;
            }

            return true;
        }
        /// <summary>
        /// Draws this element and its subtree with a transform built from the viewport, viewBox and
        /// preserveAspectRatio, followed by user zoom and pan. Graphics transforms prepend, so the
        /// last transform added here is the first applied to drawing coordinates: drawn points are
        /// panned, zoomed, shifted by the viewBox origin and the alignment, then fitted and placed.
        /// The graphics state is saved before any change and restored after Draw.
        /// </summary>
        internal override void OnDraw(Graphics g)
        {
            Control control = ((CSVGDocument)OwnerDocument).SVGUserControl;

            // Timeouts are polled on every draw, before the visibility check, so they keep running
            // while this element is hidden.
            FireTimeoutEvents();

            if (Display == objectVisibilityType.VISIBILITY_HIDDEN ||
                Visibility == objectVisibilityType.VISIBILITY_HIDDEN)
                return;

            GraphicsState state = g.Save();

            RectangleF rect = new RectangleF();
            rect.X = 0;
            rect.Y = 0;

            // A nested svg element keeps a viewport assigned elsewhere and falls back to its own
            // width and height only while that viewport is still all zero.
            if (OwnerSVGElement != null)
            {
                rect.X = viewBox.animVal.x;
                rect.Y = viewBox.animVal.y;
                rect.Width = viewBox.animVal.width;
                rect.Height = viewBox.animVal.height;

            
                if ((viewport.x == 0 ) &&
                    (viewport.y == 0) &&
                    (viewport.width == 0) &&
                    (viewport.height == 0))
                {
                    viewport.x = 0;
                    viewport.y = 0;
                    viewport.width = width.animVal.value;
                    viewport.height = height.animVal.value;
                }
            }
            else
            {
                // The root element restarts font-size resolution from the default and always sizes
                // its viewport from width and height.
                CSVGLength.currentFontSize = CSVGLength.DEFAULTFONTSIZE;
                rect.X = viewBox.animVal.x;
                rect.Y = viewBox.animVal.y;
                rect.Width = viewBox.animVal.width;
                rect.Height = viewBox.animVal.height;

                viewport.x = 0;
                viewport.y = 0;
                viewport.width = width.animVal.value;
                viewport.height = height.animVal.value;
            }

            // For slice, clips to the x, y, width, height box and scales uniformly by the ratio of
            // the two axis fits. Example: width 200, height 100 and a 100 by 100 viewBox give
            // scaleX 2 and scaleY 1; width is the larger, so both axes scale by 2 / 1 = 2.
            if ((preserveAspectRatio != null) && (preserveAspectRatio.animVal.meetOrSlice == SVGMeetOrSliceType.SVG_MEETORSLICE_SLICE))
            {
                float scaleYCurrent = height.animVal.value / rect.Height;
                float scaleXCurrent = width.animVal.value / rect.Width;

                if (height.animVal.value > width.animVal.value)
                {

                    g.SetClip(new RectangleF(x.animVal.value,
                                               y.animVal.value,
                                               width.animVal.value,
                                               height.animVal.value));

                    g.ScaleTransform((scaleYCurrent/scaleXCurrent), (scaleYCurrent/scaleXCurrent));
                }
                else
                {
                    g.SetClip(new RectangleF(x.animVal.value,
                                           y.animVal.value,
                                           width.animVal.value,
                                           height.animVal.value));
                    g.ScaleTransform((scaleXCurrent/scaleYCurrent), (scaleXCurrent/scaleYCurrent));
                }                
            }

            float scaleY = 1.0f;
            float scaleX = 1.0f;

            // A viewBox with zero or negative width or height skips fitting, so content is drawn
            // at scale 1.
            if (!rect.IsEmpty)
            {
                if ((control != null) && (control.Height == 0))
                {
                    return;
                }

                // For the root with a control, the viewBox is fitted into the control less 2
                // pixels. A 202 by 402 control and a 100 by 100 viewBox give scaleX 2 and scaleY
                // 4. Align none or ForceFit stretches each axis by its own factor; otherwise one
                // factor is used on both axes.
                if ((control != null) && (OwnerSVGElement == null))
                {
                    scaleY = ((float)(control.Height - 2) / rect.Height);
                    scaleX = ((float)(control.Width - 2) / rect.Width);
                    if ( ( (preserveAspectRatio != null) && (preserveAspectRatio.animVal.align == SVGPreserveAspectRatioType.SVG_PRESERVEASPECTRATIO_NONE) ) || ( (CSVGDocument)OwnerDocument).ForceFit )
                    {
                        g.ScaleTransform(scaleX , scaleY);
                    }
                    else 
                    {
                        // Uses scaleY when it is the smaller factor and non-zero, otherwise scaleX
                        // unless that is zero, in which case no scale is applied; the example
                        // above scales by 2.
                        if ((scaleY < scaleX)  && (scaleY != 0))
                        {
                            g.ScaleTransform(scaleY, scaleY);
                        }
                        else
                        {
                            if (scaleX != 0)
                            {
                                g.ScaleTransform(scaleX, scaleX);
                            }
                        }
                    }
                }
                else
                {
                    // Nested or control-less case: places the element at x, y, then fits the
                    // viewBox into width and height. Example: width 50, height 100 and a 100 by
                    // 100 viewBox give 0.5 and 1, so both axes scale by 0.5.
                    if ((x.animVal.value != 0 ) || (y.animVal.value != 0))
                    {
                        g.TranslateTransform(x.animVal.value, y.animVal.value);
                    }

                    scaleY = ((float)height.animVal.value / rect.Height);
                    scaleX = ((float)width.animVal.value / rect.Width);
                    // With both factors zero, the root element's width and height are copied into
                    // this element's animated values and the factors are recomputed.
                    if ((scaleY == 0 ) && (scaleX == 0))
                    {
                        height.animVal.value = 
                            ((ISvgSvgElement)OwnerDocument.DocumentElement).height.animVal.value;
                        width.animVal.value = 
                            ((ISvgSvgElement)OwnerDocument.DocumentElement).width.animVal.value;
                        scaleY = ((float)height.animVal.value / rect.Height);
                        scaleX = ((float)width.animVal.value / rect.Width);

                    }

                    if (((CSVGDocument)OwnerDocument).ForceFit)
                    {
                        g.ScaleTransform(scaleX , scaleY);
                    }
                    else if (scaleY < scaleX)
                    {
                        g.ScaleTransform(scaleY, scaleY);
                    }
                    else
                    {
                        g.ScaleTransform(scaleX, scaleX);
                    }
                }
            }

            float xAdjust = 0.0f;
            float yAdjust = 0.0f;
            // Alignment offsets are computed only for nested elements that have
            // preserveAspectRatio; other align values leave both at 0. Each offset is in viewBox
            // units and is negated below together with the viewBox origin.
            if(preserveAspectRatio != null && OwnerSVGElement != null)
            {
                switch (preserveAspectRatio.animVal.align)
                {
                    case SVGPreserveAspectRatioType.SVG_PRESERVEASPECTRATIO_XMIDYMID:
                        if (preserveAspectRatio.animVal.meetOrSlice != SVGMeetOrSliceType.SVG_MEETORSLICE_SLICE)
                        {
                            // Meet with a wide viewport centres horizontally. Example: a 100 by
                            // 100 viewBox, a 200 by 100 viewport and scaleY 1 give xAdjust = 50 -
                            // 100 = -50, so content shifts 50 units right.
                            if (viewport.width > viewport.height)
                            {
                                xAdjust = ((viewBox.animVal.width / 2) - (viewport.width / scaleY / 2));
                            }
                            else
                            {
                                yAdjust = (viewBox.animVal.height * scaleX / 2) -
                                             (viewport.height / scaleX / 2);
                            }
                        }
                        else
                        {
                            // For slice the axes swap: a wide viewport centres vertically and a
                            // tall one horizontally.
                            if (viewport.width > viewport.height)
                            {
                                yAdjust = (viewBox.animVal.height / 2) -
                                             (viewport.height / scaleX / 2);
                            }
                            else
                            {
                                xAdjust = (viewBox.animVal.width / 2) -
                                             (viewport.width / scaleY / 2);
                            }
                        }
                        break;
                    case SVGPreserveAspectRatioType.SVG_PRESERVEASPECTRATIO_XMAXYMAX:
                        if (preserveAspectRatio.animVal.meetOrSlice != SVGMeetOrSliceType.SVG_MEETORSLICE_SLICE)
                        {
                            // xMaxYMax uses the full difference instead of half, pushing content
                            // to the right or bottom edge.
                            if (viewport.width > viewport.height)
                            {
                                xAdjust = (viewBox.animVal.width) -
                                             (viewport.width / scaleY);
                            }
                            else
                            {
                                yAdjust = (viewBox.animVal.height * scaleX) -
                                             (viewport.height / scaleX);
                            }
                        }
                        else
                        {
                            if (viewport.width > viewport.height)
                            {
                                yAdjust = (viewBox.animVal.height) -
                                             (viewport.height / scaleX);
                            }
                            else
                            {
                                xAdjust = (viewBox.animVal.width) -
                                             (viewport.width / scaleY);
                            }
                        }
                        break;

                }              
            }
            
            // Moves the viewBox origin, adjusted for alignment, to the top left: viewBox "10 20
            // 100 100" with no adjustment gives a translation of (-10, -20). Skipped when all four
            // values are zero.
            if( ((rect.X != 0) || 
                (rect.Y != 0) ||
                (xAdjust != 0) || 
                (yAdjust != 0) )
                )
            {
                g.TranslateTransform(((rect.X + xAdjust)*-1) , ((rect.Y + yAdjust)*-1));
            }

            // User zoom and pan are added last, so they act on drawing coordinates before the
            // viewBox mapping.
            g.ScaleTransform(currentScale, currentScale);
            g.TranslateTransform(currentTranslate.x, currentTranslate.y);

            // Draw receives the fully transformed Graphics; Restore then undoes every transform
            // and clip set in this method.
            Draw(this, g);

            g.Restore(state);
        }


        /// <summary>
        /// Raises this element's event for an already known target, without hit testing; the
        /// following OnMouse methods do the same for their events.
        /// </summary>
        internal void OnMouseClick(System.Xml.XmlElement target, MouseEventArgsF evtArgs)
        {
            if (MouseClick != null) MouseClick(target, evtArgs);
        }

        internal void OnMouseDoubleClick(System.Xml.XmlElement target, MouseEventArgsF evtArgs)
        {
            if (MouseDoubleClick != null) MouseDoubleClick(target, evtArgs);
        }

        internal void OnMouseDown(System.Xml.XmlElement target, MouseEventArgsF evtArgs)
        {
            if (MouseDown != null) MouseDown(target, evtArgs);
        }

        internal void OnMouseMove(System.Xml.XmlElement target, MouseEventArgsF evtArgs)
        {
            if (MouseMove != null) MouseMove(target, evtArgs);
        }

        internal void OnMouseOver(System.Xml.XmlElement target, MouseEventArgsF evtArgs)
        {
            if (MouseOver != null) MouseOver(target, evtArgs);
        }

        internal void OnMouseUp(System.Xml.XmlElement target, MouseEventArgsF evtArgs)
        {
            if (MouseUp != null) MouseUp(target, evtArgs);
        }

        public void pauseAnimations()
        {
            animationPaused = true;
        }

        /// <summary>
        /// Brings this element back to its base state. Missing attributes get defaults: the viewBox
        /// and size come from the current viewport, and x and y get new lengths. Every animated
        /// value is then copied from its base value, and the children are reset before the base
        /// class. LoadValueOnNodeChange relies on this having created the animated lengths.
        /// </summary>
        internal override void Reset()
        {
            if (_viewBox == null)
            {
                _viewBox = new CSVGAnimatedRect();
                _viewBox.baseVal.x = 0;
                _viewBox.baseVal.y = 0;
                _viewBox.baseVal.width = _viewport.width;
                _viewBox.baseVal.height = _viewport.height;
            }
            if (_height == null)
            {
                _height = new CSVGAnimatedLength(this, SVGOrientation.SVG_ORIENTATION_Y);
                _height.baseVal.value = _viewport.height;
            }
            if (_width == null)
            {
                _width = new CSVGAnimatedLength(this, SVGOrientation.SVG_ORIENTATION_X);
                _width.baseVal.value = _viewport.width;
            }
            if (_x == null)
            {
                _x = new CSVGAnimatedLength(this, SVGOrientation.SVG_ORIENTATION_X);                
            }
            if (_y == null)
            {
                _y = new CSVGAnimatedLength(this, SVGOrientation.SVG_ORIENTATION_Y);                
            }
            _height.animVal.value = _height.baseVal.value;
            _width.animVal.value = _width.baseVal.value;
            _x.animVal.value = _x.baseVal.value;
            _y.animVal.value = _y.baseVal.value;
            _viewBox.animVal.x = _viewBox.baseVal.x;
            _viewBox.animVal.y = _viewBox.baseVal.y;
            _viewBox.animVal.width = _viewBox.baseVal.width;
            _viewBox.animVal.height = _viewBox.baseVal.height;

            // The document element has no owner svg element, which OnDraw uses to tell root
            // drawing from nested drawing.
            if (OwnerDocument.DocumentElement == this)
            {
                _ownerSVGElement = null;
            }
            
            if (_preserveAspectRatio != null)
            {
                _preserveAspectRatio.animVal.align = _preserveAspectRatio.baseVal.align;
                _preserveAspectRatio.animVal.meetOrSlice = _preserveAspectRatio.baseVal.meetOrSlice;
            }

            foreach (XmlNode node in ChildNodes)
            {
                CSVGElement childNode = node as CSVGElement;
                if (childNode != null)
                {
                    childNode.Reset();
                }
                else if (node.NodeType == XmlNodeType.EntityReference)
                {
                    foreach (XmlNode node2 in node.ChildNodes)
                    {
                        CSVGElement childNode2 = node2 as CSVGElement;
                        if (childNode2 != null)
                        {
                            childNode2.ShadowDomParentNode = this;
                            childNode2.Reset();
                        }
                    }
                }
            }
            // Called last, after this element's own values and all of its children have been
            // reset.
            base.Reset();
        }

        /// <summary>
        /// Builds the script host once per document; it does nothing if a host already exists or
        /// the window isn't an SVGViewControl. Script elements are filtered by the view's C# and
        /// JScript switches, and each kept element is reset. Only the JScript sources are joined
        /// and compiled, wrapped in a ScriptHost class that supplies document, window, alert and
        /// setTimeout. On success the host is created, and InitializeSVGDOCUMENT runs with the
        /// document as evt.target.
        /// </summary>
        public void ResetScript()
        {
            if (ScriptHost == null)
            {
                SVGVIEW.SVGViewControl view = ((CSVGDocument)OwnerDocument).window as SVGVIEW.SVGViewControl;
                if (view == null)
                    return;
                XmlNodeList nodeList = OwnerDocument.GetElementsByTagName("script");
                string scriptCode = "";

                for (int i = 0; i < nodeList.Count; i++)
                {
                    CSVGScriptElement element = nodeList[i] as CSVGScriptElement;
                    // C# scripts are skipped when .NET scripting is off; every other code type
                    // falls under the JScript switch below.
                    if ((!view.EnableDotNetScript) && (element.codeType == CodeType.CSharp))
                    {
                        continue;
                    }
                    if ((!view.EnableJScriptScript) && (element.codeType != CodeType.CSharp))
                    {
                        continue;
                    }
                    element.ResetScript();
                    // C# elements that pass the filters are reset, but only JScript source is
                    // collected here.
                    if (element.codeType == CodeType.JScript)
                    {
                        scriptCode += element.ScriptSource;
                    }
                }
                if (scriptCode.Length > 0)
                {
                    // The wrapper makes every script function a member of ScriptHost, which is
                    // what FireStringEvent invokes by name; document and window stay unset until
                    // InitializeSVGDOCUMENT runs.
                    scriptCode = "import System; import SVGDOM; import DOM; public class ScriptHost {" +
                                    "\n\nvar document;" +
                                    "\n\n" +
                                    "\n\nvar window;" +
                                    "\n\nfunction InitializeSVGDOCUMENT(evt){ document = evt.target; " +
                                    "\nwindow = document.window; }" +
                                    "\n\nfunction alert(message){ document.window.alert(message); }" +
                                    "\n\nfunction setTimeout(funcString, timer_increment){document.window.setTimeout(funcString, timer_increment);}" + 
                                    "\n\n" + scriptCode + "\n}";
                    // Handler names in add and remove listener calls are quoted before compiling.
                    DoEventListenerHack(ref scriptCode);
                    Microsoft.JScript.JScriptCodeProvider provider = new Microsoft.JScript.JScriptCodeProvider();
                    CompilerResults results = CompileScript(scriptCode, provider);
                    // The collection also holds warnings, so warnings alone stop the host from
                    // being created; each entry is listed with its number, text and line in one
                    // message box.
                    if (results.Errors.Count > 0)
                    {
                        scriptCode = "";
                        foreach (CompilerError error in results.Errors)
                        {
                            if (!error.IsWarning)
                            {
                                scriptCode += "Error: ";
                            }
                            else
                            {
                                scriptCode += "Warning: ";
                            }
                            scriptCode = scriptCode + error.ErrorNumber + error.ErrorText + " Line - " + error.Line + "\n";
                        }
                        MessageBox.Show(scriptCode, "Compile Error");
                    }
                    else
                    {
                        ((CSVGDocument)OwnerDocument).scriptHost = results.CompiledAssembly.CreateInstance("ScriptHost");
                        // evt.target becomes the document, so the wrapper's InitializeSVGDOCUMENT
                        // stores it as document and reads window from it.
                        FireStringEvent(OwnerDocument, "InitializeSVGDOCUMENT(evt)");
                    }
                }
            }
        }

        /// <summary>
        /// Rebuilds preserveAspectRatio from substrings of desc, writing base values only. Later
        /// checks win: "none" overrides any align keyword, and "meet" is tested before "slice".
        /// Example: "xMidYMid slice" gives align xMidYMid with slice. A keyword that is not found
        /// leaves the new object's default.
        /// </summary>
        private void SetAspectRatio(string desc)
        {
            _preserveAspectRatio = new CSVGAnimatedPreserveAspectRatio();

            if (desc.LastIndexOf("meet") != -1) _preserveAspectRatio.baseVal.meetOrSlice = SVGMeetOrSliceType.SVG_MEETORSLICE_MEET;
            else if (desc.LastIndexOf("slice") != -1) _preserveAspectRatio.baseVal.meetOrSlice = SVGMeetOrSliceType.SVG_MEETORSLICE_SLICE;

            if (desc.LastIndexOf("xMinYMin") != -1) _preserveAspectRatio.baseVal.align = SVGPreserveAspectRatioType.SVG_PRESERVEASPECTRATIO_XMINYMIN;
            if (desc.LastIndexOf("xMidYMid") != -1) _preserveAspectRatio.baseVal.align = SVGPreserveAspectRatioType.SVG_PRESERVEASPECTRATIO_XMIDYMID;
            if (desc.LastIndexOf("xMaxYMax") != -1) _preserveAspectRatio.baseVal.align = SVGPreserveAspectRatioType.SVG_PRESERVEASPECTRATIO_XMAXYMAX;
        
            if ( desc.LastIndexOf("none") != -1 )
            {
                _preserveAspectRatio.baseVal.align = SVGPreserveAspectRatioType.SVG_PRESERVEASPECTRATIO_NONE;
            }
        }

        /// <summary>
        /// Moves the clock so that getCurrentTime returns the given seconds right away: setting 2.5
        /// puts _startTime 2500 ticks before now.
        /// </summary>
        public void setCurrentTime(float seconds)
        {
            _startTime = Environment.TickCount - (long)(seconds * 1000);
        }

        /// <summary>
        /// Forwards window coordinates unchanged to hit testing; no zoom or pan conversion happens
        /// here or in the other SetMouse methods.
        /// </summary>
        public XmlNode SetMouseClick(MouseEventArgsF e)
        {
            PointF _mousePt = new PointF(e.X, e.Y);
            return InternalMouseClick(_mousePt, e);
        }

        public XmlNode SetMouseDoubleClick(MouseEventArgsF e)
        {
            PointF _mousePt = new PointF(e.X, e.Y);
            return InternalMouseDoubleClick(_mousePt, e);
        }

        public XmlNode SetMouseDown(MouseEventArgsF e)
        {            
            PointF _mousePt = new PointF(e.X, e.Y);
            return InternalMouseDown(_mousePt, e);
        }

        public XmlNode SetMouseMove(MouseEventArgsF e)
        {
            PointF _mousePt = new PointF(e.X, e.Y);
            return InternalMouseMove(_mousePt, e);
        }

        public XmlNode SetMouseOver(MouseEventArgsF e)
        {
            PointF _mousePt = new PointF(e.X, e.Y);
            return InternalMouseOver(_mousePt, e);
        }

        public XmlNode SetMouseUp(MouseEventArgsF e)
        {
            PointF _mousePt = new PointF(e.X, e.Y);
            return InternalMouseUp(_mousePt, e);
        }

        /// <summary>
        /// Asks every child in document order, and the last child reporting a hit wins; a hit that
        /// is not a CSVGVisibleShape counts as none. MouseClick is raised even without a hit, with
        /// a null target. Any exception from the listeners or the shape is swallowed.
        /// </summary>
        public XmlNode InternalMouseClick(PointF pt, MouseEventArgsF evtArgs)
        {
            CSVGVisibleShape returnElement = null;
            foreach (XmlNode node in ChildNodes)
            {
                SupportsMouseEvents childNode = node as SupportsMouseEvents;
                if (childNode != null)
                {
                    XmlNode currentReturnElement = childNode.InternalMouseClick(pt, evtArgs);
                    if (currentReturnElement != null) returnElement = currentReturnElement as CSVGVisibleShape;
                }
            }
            try
            {
                if (MouseClick != null) MouseClick(returnElement, evtArgs);
                if (returnElement != null)
                {                 
                    returnElement.FireMouseClick(evtArgs);
                }

            }
            catch (Exception ex)
            {
                ex =ex;
            }
            return returnElement;
        }

        public XmlNode InternalMouseDoubleClick(PointF pt, MouseEventArgsF evtArgs)
        {
            CSVGVisibleShape returnElement = null;
            foreach (XmlNode node in ChildNodes)
            {
                SupportsMouseEvents childNode = node as SupportsMouseEvents;
                if (childNode != null)
                {
                    XmlNode currentReturnElement = childNode.InternalMouseDoubleClick(pt, evtArgs);
                    if (currentReturnElement != null) returnElement = currentReturnElement as CSVGVisibleShape;
                }
            }
            
            // Unlike clicks, the double-click event and the shape's handler run only when a shape
            // was hit.
            if ((returnElement != null) && (MouseDoubleClick != null) ) MouseDoubleClick(returnElement, evtArgs);
            if (returnElement != null)
            {
                returnElement.FireMouseDoubleClick(evtArgs);
            }
            return returnElement;
        }

        public XmlNode InternalMouseDown(PointF pt, MouseEventArgsF evtArgs)
        {
            CSVGVisibleShape returnElement = null;
            foreach (XmlNode node in ChildNodes)
            {
                SupportsMouseEvents childNode = node as SupportsMouseEvents;
                if (childNode != null)
                {
                    XmlNode currentReturnElement = childNode.InternalMouseDown(pt, evtArgs);
                    if (currentReturnElement != null) returnElement = currentReturnElement as CSVGVisibleShape;
                }
            }
            
            // Listeners hear about the press before the shape's own handler runs.
            if ((returnElement != null) && (MouseDown != null) ) MouseDown(returnElement, evtArgs);
            if (returnElement != null)
            {
                returnElement.FireMouseDown(evtArgs);
            }
            
            return returnElement;
        }

        /// <summary>
        /// Hit-tests like the other handlers, then tracks hover through the shared
        /// CSVGVisibleShape.mouseoverElement. When the hit shape differs from the previous one,
        /// MouseOut and the old shape's handler run before MouseOver and the new shape's handler.
        /// Finally the control cursor follows the hovered shape, or returns to the default cursor
        /// when nothing is hit.
        /// </summary>
        public XmlNode InternalMouseMove(PointF pt, MouseEventArgsF evtArgs)
        {
            CSVGVisibleShape oldMouseOverElement = CSVGVisibleShape.mouseoverElement;
            CSVGVisibleShape returnElement = null;
            foreach (XmlNode node in ChildNodes)
            {
                SupportsMouseEvents childNode = node as SupportsMouseEvents;
                if (childNode != null)
                {
                    XmlNode currentReturnElement = childNode.InternalMouseMove(pt, evtArgs);
                    if (currentReturnElement != null) returnElement = currentReturnElement as CSVGVisibleShape;
                }
            }
            
            if ((returnElement != null) && (MouseMove != null) ) MouseMove(returnElement, evtArgs);
            // MouseMove is raised with a null target when nothing is hit, so listeners see every
            // move.
            if ((returnElement == null) && (MouseMove != null) ) MouseMove(null, evtArgs);
            if (returnElement != null)
            {
                returnElement.FireMouseMove(evtArgs);
            }
            
            CSVGVisibleShape.mouseoverElement = returnElement;
            if (CSVGVisibleShape.mouseoverElement != oldMouseOverElement)
            {
                // MouseOut is raised even when the previous element was null, as when entering the
                // first shape.
                if (MouseOut != null) MouseOut(oldMouseOverElement, evtArgs);
                if (oldMouseOverElement != null) oldMouseOverElement.FireMouseOut(evtArgs);
                if ( (returnElement != null) && (MouseOver != null) ) MouseOver(CSVGVisibleShape.mouseoverElement, evtArgs);
                if (returnElement != null) returnElement.FireMouseOver(evtArgs);
            }
            if (returnElement != null)
            {
                Cursor _cur = returnElement.GetCursor();
                if (_cur == null) _cur = Cursors.Default;
                // The cursor is assigned only when it differs, which avoids redundant cursor
                // changes.
                if (_cur != ((CSVGDocument)OwnerDocument).SVGUserControl.Cursor) ((CSVGDocument)OwnerDocument).SVGUserControl.Cursor = _cur;
                return returnElement;              
            }
            else
            {
                ((CSVGDocument)OwnerDocument).SVGUserControl.Cursor = Cursors.Default;
                return returnElement;
            }
            
        }
        /// <summary>
        /// Always returns null; hover is handled inside InternalMouseMove instead.
        /// </summary>
        public XmlNode InternalMouseOver(PointF pt, MouseEventArgsF evtArgs)
        {
            return null;
        }

        public XmlNode InternalMouseUp(PointF pt, MouseEventArgsF evtArgs)
        {
            CSVGVisibleShape returnElement = null;
            foreach (XmlNode node in ChildNodes)
            {
                SupportsMouseEvents childNode = node as SupportsMouseEvents;
                if (childNode != null)
                {
                    XmlNode currentReturnElement = childNode.InternalMouseUp(pt, evtArgs);
                    if (currentReturnElement != null) returnElement = currentReturnElement as CSVGVisibleShape;
                }
            }
            
            // Same order as mouse down: listeners first, then the shape.
            if ((returnElement != null) && (MouseUp != null)) MouseUp(returnElement, evtArgs);
            if (returnElement != null)
            {
                returnElement.FireMouseUp(evtArgs);
            }
            
            return returnElement;
        }
        /// <summary>
        /// Converts dots per inch to pixels per millimetre: 96 DPI gives 96 / 25.4 ≈ 3.78. The
        /// screen and pixel-unit values get the same result for each axis.
        /// </summary>
        public void SetScreenResolution(float DpiX, float DpiY)
        {
            _screenPixelToMillimeterY = DpiY / 25.4f;
            _pixelUnitToMillimeterY = DpiY / 25.4f;

            _screenPixelToMillimeterX = DpiX / 25.4f;
            _pixelUnitToMillimeterX = DpiX / 25.4f;
        }

        public ulong suspendRedraw(ulong max_wait_milliseconds)
        {
            throw new Exception("Not Implemented Yet");
        }

        public void unpauseAnimations()
        {
            animationPaused = false;
        }

        public void unsuspendRedraw(ulong suspend_handle_id)
        {
            throw new Exception("Not Implemented Yet");
        }

        public void unsuspendRedrawAll()
        {
            throw new Exception("Not Implemented Yet");
        }

        /// <summary>
        /// Raised by the Internal mouse handlers and the OnMouse methods; each listener gets the
        /// hit shape, or null when nothing was hit.
        /// </summary>
        public event MouseClickEventHandler MouseClick;
        public event MouseDoubleClickEventHandler MouseDoubleClick;
        public event MouseDownEventHandler MouseDown;
        public event MouseMoveEventHandler MouseMove;
        public event MouseOutEventHandler MouseOut;
        public event MouseOverEventHandler MouseOver;
        public event MouseUpEventHandler MouseUp;


        #endregion

        #region ISvgSvgElement Members

        public bool BubbleEvents
        {
            get { return _BubbleEvents; }
            set { _BubbleEvents = value; }
        }

        public string contentScriptType
        {
            get { throw new Exception("Not Implemented Yet"); }
            set { throw new Exception("Not Implemented Yet"); }
        }

        public string contentStyleType
        {
            get { throw new Exception("Not Implemented Yet"); }
            set { throw new Exception("Not Implemented Yet"); }
        }

        /// <summary>
        /// Read by OnDraw on every draw, so a change takes effect on the next draw.
        /// </summary>
        public float currentScale
        {
            get { return _currentScale; }
            set { _currentScale = value; }
        }

        /// <summary>
        /// Returns the live point, so setting its x or y pans the next draw.
        /// </summary>
        public ISvgPoint currentTranslate
        {
            get { return _currentTranslate; }
        }

        public ISvgViewSpec currentView
        {
            get { throw new Exception("Not Implemented Yet"); }
        }

        public ISvgAnimatedLength height
        {
            get { return _height; }
        }

        public float pixelUnitToMillimeterX
        {
            get { return _pixelUnitToMillimeterX; }
        }

        public float pixelUnitToMillimeterY
        {
            get { return _pixelUnitToMillimeterY; }
        }

        public ISvgAnimatedPreserveAspectRatio preserveAspectRatio
        {
            get { return _preserveAspectRatio; }
        }

        public float screenPixelToMillimeterX
        {
            get { return _screenPixelToMillimeterX; }
        }

        public float screenPixelToMillimeterY
        {
            get { return _screenPixelToMillimeterY; }
        }

        /// <summary>
        /// Stored on the owning CSVGDocument, so all svg elements of a document share one host;
        /// ResetScript creates it only while this is null.
        /// </summary>
        private object ScriptHost
        {
            get { return ((CSVGDocument)OwnerDocument).scriptHost; }
        }

        /// <summary>
        /// Setting true copies the base viewBox, width and height into their animated values; x and
        /// y are left alone, and setting false changes nothing else.
        /// </summary>
        public bool useCurrentView
        {
            get { return _useCurrentView; }
            set
            {
                _useCurrentView = value;
                if (_useCurrentView)
                {
                    _viewBox.animVal.x = _viewBox.baseVal.x;
                    _viewBox.animVal.y = _viewBox.baseVal.y;
                    _viewBox.animVal.width = _viewBox.baseVal.width;
                    _viewBox.animVal.height = _viewBox.baseVal.height;

                    height.animVal.value = height.baseVal.value;
                    width.animVal.value = width.baseVal.value;
                }
            }
        }

        public ISvgAnimatedRect viewBox
        {
            get { return _viewBox; }
        }

        /// <summary>
        /// Returns the live rectangle that OnDraw writes.
        /// </summary>
        public ISvgRect viewport
        {
            get { return _viewport; }
        }

        public ISvgAnimatedLength width
        {
            get { return _width; }
        }

        public ISvgAnimatedLength x
        {
            get { return _x; }
        }

        public ISvgAnimatedLength y
        {
            get { return _y; }
        }

        public SVGZoomAndPanType zoomAndPan
        {
            get { return _zoomAndPan; }
            set { _zoomAndPan = value; }
        }
        #endregion

        #region SVG Draw Properations
        /// <summary>
        /// Drawing state created in the constructor; currentStyle and baselineShift start at their
        /// defaults.
        /// </summary>
        internal System.Drawing.Brush currentBrush;
        internal System.Drawing.Pen currentPen;
        internal System.Drawing.PointF currentTextPosition;
        internal System.Drawing.Font currentFont;
        internal System.Drawing.StringFormat stringformat;
        internal int currentStyle;
        internal string baselineShift;
        #endregion

        #region IXmlElement member overrides
        /// <summary>
        /// Explicit interface implementation that forwards to this object's own IsEmpty member.
        /// </summary>
        bool DOM.IXmlElement.IsEmpty
        {
            get { return IsEmpty; }
            set { IsEmpty = value; }
        }
        #endregion

    }
}
