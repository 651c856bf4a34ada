/*
 * Holds the values of an SVG view element: attribute parsing fills a base viewBox rectangle and a
 * viewTarget list, and Reset copies the base viewBox into the animated one. Only these two values
 * are kept. externalResourcesRequired and preserveAspectRatio return null, zoomAndPan always reads
 * SVG_ZOOMANDPAN_UNKNOWN, and its setter stores nothing.
 */
using System;
using System.Xml;
using System.Windows.Forms.Design;
using System.Collections.Specialized;
using System.Globalization;
using System.Windows.Forms;

namespace SVGDOM
{
    /// <summary>更改视图位置</summary>
    internal class CSVGViewElement : CSVGElement ,
        ISvgViewElement, IDisposable
    {
        #region Attributes

        private ISvgAnimatedRect _viewBox;
        private CSVGStringList _viewTarget;

        #endregion

        /// <summary>
        ///A constructor to allow creation of a CSVGViewElement object from elsewhere.
        /// </summary>
        public CSVGViewElement(string prefix, string localName, string namespaceURI, XmlDocument doc)
            : base(prefix, localName, namespaceURI, doc)
        {
            // _viewTarget is not created here, so viewTarget returns null until a viewTarget
            // attribute has been parsed.
            _viewBox = new CSVGAnimatedRect();
        }


        /// <summary>
        /// The explicit interface member forwards to the element's own IsEmpty for both get and
        /// set.
        /// </summary>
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
        #region methods

        /// <summary>
        /// This method executes when an element node is read from an xml file.  It parses
        /// the attributes and stores them in the node ready for its children to be read.
        /// </summary>
        /// <returns>A result enumeration indicates success or failure.</returns>
        internal override SVGResult LoadSVGElementFromXMLNode(string attrName, string attrValue)
        {
            try
            {
                switch (attrName)
                {
                    case "viewBox":     //left,top,width,height
                        // The viewBox is applied only when the parsed list has exactly four items,
                        // in the order x, y, width, height. For example, items 0, 0, 200, 100 give
                        // width 200 and height 100, while three or five items leave the base
                        // rectangle unchanged without error.
                        StringCollection parameters = CSVGParse.StringListFromString(attrValue);
                        if (parameters.Count == 4)
                        {
                            // The invariant culture makes a dot the decimal separator in any
                            // locale. A value that is not a number throws, and the catch below
                            // turns that into SVGResult.Exception, possibly after earlier fields
                            // were already set.
                            this._viewBox.baseVal.x = Convert.ToSingle(parameters[0], CultureInfo.InvariantCulture);
                            this._viewBox.baseVal.y = Convert.ToSingle(parameters[1], CultureInfo.InvariantCulture);
                            this._viewBox.baseVal.width = Convert.ToSingle(parameters[2], CultureInfo.InvariantCulture);
                            this._viewBox.baseVal.height = Convert.ToSingle(parameters[3], CultureInfo.InvariantCulture);
                        }
                        break;
                    case "viewTarget":
                        // Each viewTarget attribute replaces the list with a new one that holds
                        // the whole raw value as a single item, without splitting it.
                        this._viewTarget = new CSVGStringList();
                        this._viewTarget.appendItem(attrValue);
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
        /// Update animVals to baseVals.
        /// </summary>
        internal override void Reset()
        {
            base.Reset();
            // The fields are copied one at a time, so any animated viewBox change is dropped and
            // animVal again matches the parsed base.
            this._viewBox.animVal.x = this._viewBox.baseVal.x;
            this._viewBox.animVal.y = this._viewBox.baseVal.y;
            this._viewBox.animVal.width = this._viewBox.baseVal.width;
            this._viewBox.animVal.height = this._viewBox.baseVal.height;
        }

        #endregion

        #region Properties

        public ISvgAnimatedBoolean externalResourcesRequired
        {
            get
            {
                return null;
            }
        }

        public ISvgAnimatedPreserveAspectRatio preserveAspectRatio
        {
            get
            {
                return null;
            }
        }

        public ISvgAnimatedRect viewBox
        {
            get
            {
                return this._viewBox;
            }
        }

        public ISvgStringList viewTarget
        {
            get
            {
                return this._viewTarget;
            }
        }

        public SVGZoomAndPanType zoomAndPan
        {
            get
            {
                return SVGZoomAndPanType.SVG_ZOOMANDPAN_UNKNOWN;
            }
            set
            {
            }
        }

        #endregion

    }//CSVGViewElement class
}
