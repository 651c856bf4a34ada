using System;
using System.Xml;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace SVGDOM
{
    /// <summary>
    /// This class handles &lt;use&gt; elements. 
    /// </summary>
    /// <remarks>Note we do not draw "use" elements as specified in the SVG
    /// spec because that process requires extending existing nodes.  Since we cannot
    /// do that readily in .NET we employ a different technique where we create our
    /// own node, copy attributes then graft children onto our new node and draw from there.
    /// Some functionality with respect to getting the bounding box is also done differently.
    /// As a result there may be some unforseen consequence from using this approach but
    /// documents with well-formed use elements seem to work correctly.
    /// </remarks>
    internal class CSVGUseElement : CSVGVisibleShape, ISvgUseElement
    {
        #region Attributes

        private CSVGElementInstance _animatedInstanceRoot;
        private ISvgAnimatedLength _height;
        private ISvgAnimatedString _href;
        private CSVGElementInstance _instanceRoot;
        private ISvgAnimatedLength _width;
        private ISvgAnimatedLength _x;
        private ISvgAnimatedLength _y;

        #endregion

        #region Constructors and Destructor

        
        /// <summary>
        ///A constructor to allow creation of a CSVGUseElement object from elsewhere.
        /// </summary>
        public CSVGUseElement(string prefix, string localName, string namespaceURI, XmlDocument doc)
            : base(prefix, localName, namespaceURI, doc)
        {
            _x = new CSVGAnimatedLength(_ownerSVGElement, SVGOrientation.SVG_ORIENTATION_X);
            _y = new CSVGAnimatedLength(_ownerSVGElement, SVGOrientation.SVG_ORIENTATION_Y);
            _width = new CSVGAnimatedLength(_ownerSVGElement, SVGOrientation.SVG_ORIENTATION_X);
            _height = new CSVGAnimatedLength(_ownerSVGElement, SVGOrientation.SVG_ORIENTATION_Y);
            _href = new CSVGAnimatedString();
            
        }

        #endregion

        #region methods

        /// <summary>
        /// This method executes when an element node is read from an xml file.  It parses
        /// the attributes and stores them in the node ready for its children to be read.
        /// </summary>
        internal override SVGResult LoadSVGElementFromXMLNode(string attrName, string attrValue)
        {
            try
            {
                switch (attrName)
                {
                    case "x":
                        _x.baseVal.valueAsString = attrValue;
                        break;
                    case "y":
                        _y.baseVal.valueAsString = attrValue;
                        break;
                    case "width":
                        _width.baseVal.valueAsString = attrValue;
                        break;
                    case "height":
                        _height.baseVal.valueAsString = attrValue;
                        break;
                    case "xlink:href":
                    case "href":
                        _href.baseVal = attrValue;
                        break;
                    default:
                        {
                            return base.LoadSVGElementFromXMLNode(attrName, attrValue);
                        }
                }
            }
            catch (Exception ex)
            {
                this.LastException = ex;
                return SVGResult.Exception;
            }
            return SVGResult.OK;
        }
		/// <summary>
        ///Called by reactive scripts where an attribute has changed which may affect
        ///the presentation of the document.
        /// </summary>
        internal override bool LoadValueOnNodeChange(string attributeName, string attributeValue)
        {
            //Note this event is triggered after the attribute has been updated.
            base.LoadValueOnNodeChange(attributeName, attributeValue);
            switch (attributeName)
            {
                case "xlink:href":
                case "href":
                    _href.animVal = attributeValue; 
                    SetAnimatedInstance(attributeValue);
                    //Note this assumes that the document (and referenced elements) have been loaded first!
                    break;
                case "x":
                    _x.animVal.valueAsString = attributeValue;
                    break;
                case "y":
                    _y.animVal.valueAsString = attributeValue;
                    break;
            }
            return true;
        }

        internal override void OnDraw(Graphics g)
        {
            //Check for display:none or visibility:hidden
            if (this.Display != objectVisibilityType.VISIBILITY_HIDDEN && 
                this.Visibility != objectVisibilityType.VISIBILITY_HIDDEN &&
                this.animatedInstanceRoot != null)
            {
                GraphicsState prev2 = ApplyTransforms(this, g);

                GraphicsState prevState = null;

                if( this.x.animVal.value != 0 ||
                    this.y.animVal.value != 0)
                {
                    prevState = g.Save();

                    Matrix translateMatrix = g.Transform.Clone();
                    translateMatrix.Translate(this.x.animVal.value, this.y.animVal.value);
                    g.Transform = translateMatrix;
                }

                // clipping does not apply (nor inherit to) instance
                // but we do special hack for width/height
                if (this.width.animVal.value != 0 || this.height.animVal.value != 0)
                {
                    if (prevState == null)
                        prevState = g.Save();

                    RectangleF rect = new RectangleF(0f, 0.0f, this.width.animVal.value, this.height.animVal.value);
                    if (rect.Width < 1) 
                        rect.Width = 1;
                    if (rect.Height < 1) 
                        rect.Height = 1;

                    g.SetClip(rect);

                    RectangleF r = g.ClipBounds;
                    if (r.Height == 0f)
                    {
                        if (g.ClipBounds.Width == 0f)
                        {
                            if (prevState != null)
                                g.Restore(prevState);
                            if (prev2 != null)
                                g.Restore(prev2);
                            return;
                        }
                    }
                }

                if (this.animatedInstanceRoot != null)
                {
                    ((CSVGElement)this.animatedInstanceRoot.correspondingElement).ShadowDomParentNode = this;
                    this.DrawChildNode(this.animatedInstanceRoot.correspondingElement as XmlNode, g);
                }
               
                if (prevState != null)
                    g.Restore(prevState);

                if (this.HasChildNodes)
                {
                    this.Draw(this, g);	
                }

                if (prev2 != null)
                {
                    g.Restore(prev2);
                }

            } //if display!=none etc.
        }//OnDraw

        public override bool PointInElement(PointF pt)
        {
            pt = TransformPoint(pt);
            pt = new PointF(pt.X - this.x.animVal.value, pt.Y - this.y.animVal.value);

            if (this._animatedInstanceRoot != null)
            {
                CSVGVisibleShape elem = this._animatedInstanceRoot.correspondingElement as CSVGVisibleShape;
                if (elem != null)
                {
                    return elem.PointInElement(pt);
                }
            }
            return false;
        }

        internal override void Reset()
        {
            base.Reset();
            _height.animVal.value = _height.baseVal.value;
            _width.animVal.value = _width.baseVal.value;
            _x.animVal.value = _x.baseVal.value;
            _y.animVal.value = _y.baseVal.value;

            SetAnimatedInstance(_href.baseVal);

            foreach (XmlNode node in this.ChildNodes)
            {
                CSVGElement elem = node as CSVGElement;
                if (elem != null) elem.Reset();  // this includes title and desc
            }
        }

        #endregion

        /// <summary>
        /// setup the animatedinstance as well as intance.
        /// </summary>
        /// <param name="strID">the fragment identifier can only be used..
        /// on referencing an external graphic resource, or a graphic element which
        /// is declared earlier in the document.</param>
        ///<remarks>see http://www.w3.org/TR/SVGMobile12/struct.html#UseElementHrefAttribute</remarks>
        internal void SetAnimatedInstance(string strID)
        {
            if (strID.Length > 0)
            {
                _href.animVal = strID;
                CSVGElement element = this.OwnerDocument.GetElementById(strID) as CSVGElement;
                if (element != null)
                {
                    if (this._animatedInstanceRoot != null)
                        this._animatedInstanceRoot = null;

                    this._animatedInstanceRoot = new CSVGElementInstance(element, this, null);
                    ((CSVGElement)this._animatedInstanceRoot.correspondingElement).Reset();

                    if (this._instanceRoot != null)
                    {
                        this._instanceRoot.CleanUp();
                        this._instanceRoot = null;
                    }
                    CSVGElement clonedElement = element.CloneNode(true) as CSVGElement;
                    this._instanceRoot = new CSVGElementInstance(clonedElement, this, null);
                }
            }
        }


        #region Properties

        public ISvgElementInstance animatedInstanceRoot
        {
            get
            {
                return this._animatedInstanceRoot;
            }
        }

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

        public ISvgElementInstance instanceRoot
        {
            get
            {
                return this._instanceRoot;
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


        bool DOM.IXmlElement.IsEmpty 
        {
            get
            {
                return this.IsEmpty;
            }

            set
            {
                this.IsEmpty = value;
            }
        }

        #endregion
    }
}
