/*
 * Plays a video file as part of an SVG document. Attribute parsing stores href, x, y, width and
 * height as base values. Reset copies them to the animated values, turns href into a file path,
 * stops any earlier playback and replaces the panel. If the file exists, it adds a new panel at
 * the x/y/width/height position to the document's user control and starts looped playback in it.
 * Reset also subscribes to the document's DocumentChanging event so playback stops when the
 * document changes, and Dispose stops it too.
 */
using System;
using System.Xml;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using SVGDOM.Extended;

namespace SVGDOM
{
    /// <summary>
    /// 视频元素
    /// </summary>
	internal class CSVGVideoElement : CSVGVisibleShape , IDisposable
	{
        #region 属性


        private ISvgAnimatedLength _height;
        private CSVGAnimatedString _href;
        internal Multimedia.VideoFile _video;
        internal System.Windows.Forms.Panel _videoWindow;
        private ISvgAnimatedLength _width;
        private ISvgAnimatedLength _x;
        private ISvgAnimatedLength _y;

        public static System.Windows.Forms.Form ParentWindow = null;

        #endregion

        #region 构造和析构


        /// <summary>
        ///A constructor to allow creation of a CSVGVideoElement object from elsewhere.
        /// </summary>
        public CSVGVideoElement(string prefix, string localName, string namespaceURI, XmlDocument doc)
            : base(prefix, localName, namespaceURI, doc)
        {
            _href= new CSVGAnimatedString();
            _x = new CSVGAnimatedLength(this._ownerSVGElement, SVGOrientation.SVG_ORIENTATION_X);
            _y = new CSVGAnimatedLength(this._ownerSVGElement,SVGOrientation.SVG_ORIENTATION_Y);
            _width = new CSVGAnimatedLength(this._ownerSVGElement, SVGOrientation.SVG_ORIENTATION_X);
            _height = new CSVGAnimatedLength(this._ownerSVGElement, SVGOrientation.SVG_ORIENTATION_Y);
        }

        /// <summary>
        /// 析构方法
        /// </summary>
        public override void Dispose() 
        {
            if (this._video != null)
            {
                this._video.Stop();
            }
        }

        #endregion

        #region 方法


        /// <summary>
        /// Handles the document's DocumentChanging event and is also the first step of Reset. It
        /// stops the current video and clears the reference, so a later call or Dispose does
        /// nothing until Reset opens a new video.
        /// </summary>
        private void DocumentChanging()
        {
            if (_video!=null)
            {
                _video.Stop();
                _video = null;
            }
        } 
        
        /// <summary>
        /// 如果节点的参数名称和值匹配，重置本类的相关。。
        /// </summary>
        /// <param name="attrName">参数名</param>
        /// <param name="attrValue">参数值</param>
        /// <returns>操作状态</returns>
        internal override SVGResult LoadSVGElementFromXMLNode(string attrName, string attrValue)
        {
            // Known attributes are stored as base values only, and Reset later fills the animated
            // values from them. Both href and xlink:href write the same field, so whichever is
            // parsed later wins.
            try
            {
                switch (attrName)
                {
                    case "href":
                    case "xlink:href":
                        this._href.baseVal = attrValue;
                        break;
                    case "x":
                        this._x.baseVal.valueAsString = attrValue;
                        break;
                    case "y":
                        this._y.baseVal.valueAsString = attrValue;
                        break;
                    case "width":
                        this._width.baseVal.valueAsString = attrValue;
                        break;
                    case "height":
                        this._height.baseVal.valueAsString = attrValue;
                        break;
                    default:
                        {
                            return base.LoadSVGElementFromXMLNode(attrName, attrValue);
                        }
                }
            }
            catch(Exception ex)
            {
                // A parse failure is recorded in LastException and reported as SVGResult.Exception
                // instead of being thrown.
                this.LastException = ex;
                return SVGResult.Exception;
            }
            return SVGResult.OK;
        }

        /// <summary>
        /// 子类重写方法把子元素也进行重置
        /// </summary>
        internal override void Reset()
        {
            base.Reset();

            // Children are reset before this element's own values, and every child that is a
            // CSVGElement is included.
            foreach (XmlNode node in this.ChildNodes)
            {
                CSVGElement elem = node as CSVGElement;
                if (elem != null) elem.Reset();  // this includes title and desc
            }

            this._href.animVal = _href.baseVal;
            this._height.animVal.value = this._height.baseVal.value;
            this._width.animVal.value = this._width.baseVal.value;
            this._x.animVal.value = this._x.baseVal.value;
            this._y.animVal.value = this._y.baseVal.value;

            // An href that names an existing file is used as is, and one starting with "http" is
            // treated as remote. Anything else is prefixed with the base path of the document's
            // referrer and counts as remote only if that path does not exist either. For example,
            // "clip.avi" becomes the base path plus "clip.avi" when that file is present.
            bool isRemoteFile = false;
            CSVGDocument doc = this.OwnerDocument as CSVGDocument;
            if (!System.IO.File.Exists(this._href.animVal)) //local file?
            {
                if (_href.animVal.IndexOf("http") == 0)
                    isRemoteFile = true;
                else
                {
                    string imgPath = MiscWeb.BasePathFromString(doc.referrer);
                    this._href.animVal = imgPath + this._href.animVal; //look for it localy
                    isRemoteFile = !System.IO.File.Exists(this._href.animVal);
                }
            }

            if (isRemoteFile)
            {
               // A remote href is passed to MiscWeb.CacheURL with the document's proxy settings,
               // and the returned string becomes the path checked below.
               this._href.animVal = MiscWeb.CacheURL(this._href.animVal, doc.proxyUrl,
                    doc.proxyUserName, doc.proxyPassword); 
            }


            // The previous video is stopped and its panel disposed before a new one is created, so
            // repeated Reset calls leave this element holding at most one panel.
            DocumentChanging();
            if (this._videoWindow != null)
            {
                this._videoWindow.Dispose();
                this._videoWindow = null;
            }

            // Nothing is played when the resolved path does not exist, and by this point the old
            // video and panel are already gone.
            if (System.IO.File.Exists(this._href.animVal))
            {
                this._videoWindow = new Panel();
                // Float lengths are cast to int, which truncates toward zero; for example, an x of
                // 10.7 places the panel at 10.
                this._videoWindow.Left = (int)_x.animVal.value;
                this._videoWindow.Top = (int)_y.animVal.value;
                this._videoWindow.Width = (int)_width.animVal.value;
                this._videoWindow.Height = (int)_height.animVal.value;
                (this.OwnerDocument as CSVGDocument).SVGUserControl.Controls.Add(this._videoWindow);

                // The video gets the same path, panel and geometry, and Repeat makes it loop.
                this._video = new Multimedia.VideoFile(this._href.animVal, this._videoWindow);
                this._video.Repeat = true;
                this._video.Left = (int)_x.animVal.value;
                this._video.Top = (int)_y.animVal.value;
                this._video.Width = (int)_width.animVal.value;
                this._video.Height = (int)_height.animVal.value;

                this._video.Play();
                
            }
            // Removing the handler before adding it keeps a single subscription even though Reset
            // can run many times.
            IDocumentEvents ev = this.OwnerDocument as IDocumentEvents;
            ev.DocumentChanging -= new DocumentChangingEventHandler(DocumentChanging);
            ev.DocumentChanging += new DocumentChangingEventHandler(DocumentChanging);
        }

        #endregion

        #region 属性
        public ISvgAnimatedLength height
        {
            get
            {
                return this._height;
            }
        }

        public ISvgAnimatedString href
        {
            get
            {
                return this._href;
            }
        }

        public ISvgAnimatedLength width
        {
            get
            {
                return this._width;
            }
        }

        public ISvgAnimatedLength x
        {
            get
            {
                return this._x;
            }
        }

        public ISvgAnimatedLength y
        {
            get
            {
                return this._y;
            }
        }
        #endregion
    }
}
