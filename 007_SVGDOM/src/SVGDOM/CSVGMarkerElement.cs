/*
 * Models an SVG marker: its size, reference point and optional viewBox are parsed from attributes
 * into base values. Reset copies refX, refY and the viewBox back into their animated values and
 * then resets child elements. Runtime attribute changes ignore "offset" and pass everything else
 * to the stylable base class. The getters hand out the stored animated objects directly.
 */
using System;
using System.Collections.Specialized;
using System.Globalization;
using System.Xml;
using System.Drawing.Drawing2D;

namespace SVGDOM
{
    /// <summary>
    /// Lengths and enumerations are created in the constructor; the viewBox stays null until a
    /// viewBox attribute is parsed.
    /// </summary>
    class CSVGMarkerElement : CSVGStylableObject, ISvgMarkerElement, DOM.IXmlElement
    {
        private CSVGAnimatedLength _markerHeight;
        private CSVGAnimatedEnumeration _markerUnits;
        private CSVGAnimatedLength _markerWidth;
        private float _orientAngle;
        private CSVGAnimatedEnumeration _orientType;
        private CSVGAnimatedPreserveAspectRatio _preserveAspectRatio;
        private CSVGAnimatedLength _refX;
        private CSVGAnimatedLength _refY;
        private ISvgAnimatedRect _viewBox;

        /// <summary>
        /// refX and markerWidth use the X orientation and refY and markerHeight use Y, matching the
        /// axis each one measures.
        /// </summary>
        public CSVGMarkerElement(String prefix, String localName, String namespaceURI, XmlDocument doc)
            : base(prefix, localName, namespaceURI, doc)
        {
            _markerUnits = new CSVGAnimatedEnumeration();
            _orientType = new CSVGAnimatedEnumeration();
            _refX = new CSVGAnimatedLength(_ownerSVGElement, SVGOrientation.SVG_ORIENTATION_X);
            _refY = new CSVGAnimatedLength(_ownerSVGElement, SVGOrientation.SVG_ORIENTATION_Y);
            _markerWidth = new CSVGAnimatedLength(_ownerSVGElement, SVGOrientation.SVG_ORIENTATION_X);
            _markerHeight = new CSVGAnimatedLength(_ownerSVGElement, SVGOrientation.SVG_ORIENTATION_Y);
        }

        #region Properties

        #region IXnlElement members

        bool DOM.IXmlElement.IsEmpty
        {
            get
            {
                return base.IsEmpty;
            }
            set
            {
                base.IsEmpty = value;
            }
        }
        #endregion
        #endregion

        #region ISvgElement Members

        /// <summary>
        /// Known marker attributes fill base values and other names go to the base class. An
        /// exception from any conversion is stored in LastException and turns the result into
        /// SVGResult.Exception.
        /// </summary>
        internal override SVGResult LoadSVGElementFromXMLNode(string attrName, string attrValue)
        {
            StringCollection vals;
            try
            {
                switch (attrName)
                {
                    case "markerWidth":
                        _markerWidth.baseVal.valueAsString = attrValue;
                        break;
                    case "markerHeight":
                        _markerHeight.baseVal.valueAsString = attrValue;
                        break;
                    // Every viewBox attribute replaces the rect object. Values are split on
                    // spaces, commas, semicolons and line breaks, and they are read only when
                    // there are exactly four; otherwise the new rect keeps its defaults. Example:
                    // "0,0 10 20" gives x 0, y 0, width 10, height 20. A non-numeric entry makes
                    // Convert.ToSingle throw, which the catch reports.
                    case "viewBox":
                        _viewBox = new CSVGAnimatedRect();
                        vals = CSVGParse.StringListFromString(attrValue);
                        if (vals.Count == 4)
                        {
                            _viewBox.baseVal.x = Convert.ToSingle(vals[0], CultureInfo.InvariantCulture);
                            _viewBox.baseVal.y = Convert.ToSingle(vals[1], CultureInfo.InvariantCulture);
                            _viewBox.baseVal.width = Convert.ToSingle(vals[2], CultureInfo.InvariantCulture);
                            _viewBox.baseVal.height = Convert.ToSingle(vals[3], CultureInfo.InvariantCulture);
                            // The text "NaN" converts to float.NaN, so each of the four values is
                            // checked and replaced by 0.
                            if (float.IsNaN(_viewBox.baseVal.x))
                                _viewBox.baseVal.x = 0;
                            if (float.IsNaN(_viewBox.baseVal.y))
                                _viewBox.baseVal.y = 0;
                            if (float.IsNaN(_viewBox.baseVal.width))
                                _viewBox.baseVal.width = 0;
                            if (float.IsNaN(_viewBox.baseVal.height))
                                _viewBox.baseVal.height = 0;
                        }
                        break;
                    case "refX":
                        _refX.baseVal.valueAsString = attrValue;
                        break;
                    case "refY":
                        _refY.baseVal.valueAsString = attrValue;
                        break;
                    default:
                        return base.LoadSVGElementFromXMLNode(attrName, attrValue);
                }
                return SVGResult.OK;
            }
            catch (Exception err)
            {
                LastException = err;
                return SVGResult.Exception;
            }
        }

        /// <summary>
        /// "offset" is accepted and ignored, and every other name is handled by the base class.
        /// Exceptions are stored in LastException and reported as false.
        /// </summary>
        internal override bool LoadValueOnNodeChange(string attributeName, string attributeValue)
        {
            try
            {
                switch (attributeName)
                {
                    case "offset":
                        break;
                    default:
                        return base.LoadValueOnNodeChange(attributeName, attributeValue);
                }
            }
            catch (Exception err)
            {
                LastException = err;
                return false;
            }
            return true;
        }

        /// <summary>
        /// Restores refX, refY and, when one was parsed, all four viewBox values from their base
        /// values, then resets each child that is a CSVGElement.
        /// </summary>
        internal override void Reset()
        {
            base.Reset();
            this._refX.animVal.value = this._refX.baseVal.value;
            this._refY.animVal.value = this._refY.baseVal.value;

            if (this._viewBox != null)
            {
                this._viewBox.animVal.x = this._viewBox.baseVal.x;
                this._viewBox.animVal.y = this._viewBox.baseVal.y;
                this._viewBox.animVal.width = this._viewBox.baseVal.width;
                this._viewBox.animVal.height = this._viewBox.baseVal.height;
            }

            foreach (XmlNode node in this.ChildNodes)
            {
                CSVGElement element = node as CSVGElement;
                if (element != null)
                    element.Reset();
            }
        }

        #endregion

        #region ISvgMarkerElement Members

        public void setOrientToAngle(ISvgAngle angle)
        {
        }

        public void setOrientToAuto()
        {
        }

        #endregion

        #region ISvgMarkerElement Members

        public ISvgAnimatedBoolean externalResourcesRequired
        {
            get { return null; }
        }

        public ISvgAnimatedLength markerHeight
        {
            get { return _markerHeight; }
        }

        public ISvgAnimatedEnumeration markerUnits
        {
            get { return _markerUnits; }
        }

        public ISvgAnimatedLength markerWidth
        {
            get { return _markerWidth; }
        }

        public ISvgAnimatedAngle orientAngle
        {
            get { return null; }
        }

        public ISvgAnimatedEnumeration orientType
        {
            get { return _orientType; }
        }

        public ISvgAnimatedPreserveAspectRatio preserveAspectRatio
        {
            get { return _preserveAspectRatio; }
        }

        public ISvgAnimatedLength refX
        {
            get { return _refX; }
        }

        public ISvgAnimatedLength refY
        {
            get { return _refY; }
        }

        /// <summary>
        /// Null until a viewBox attribute has been loaded.
        /// </summary>
        public ISvgAnimatedRect viewBox
        {
            get { return _viewBox; }
        }

        public string xmllang
        {
            get
            {
                return null;
            }
            set
            {
            }
        }

        public string xmlspace
        {
            get
            {
                return null;
            }
            set
            {
            }
        }

        #endregion
    }
}
