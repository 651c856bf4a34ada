/*
 * Holds the offset of an SVG gradient stop, parsed from either a plain number or a percentage, and
 * resets its child elements along with itself.
 */
namespace SVGDOM {
    using System;
    using System.Drawing.Drawing2D;
    using System.Globalization;
    using System.Runtime.InteropServices;
    using System.Xml;

    using SVGDOM;

    using DOM;

    /// <summary>
    /// Represents the SVG &lt;stop&gt; element
    /// </summary>
    /// <include file='report.xml' path='report/functions[@name="CSVGStopElement"]/*' />
    [ComVisible(false)]
    internal class CSVGStopElement : CSVGStylableObject, ISvgStopElemen {
        /// <summary>
        /// Offset as a fraction; baseVal keeps the loaded value and animVal the value currently in
        /// effect.
        /// </summary>
        private ISvgAnimatedNumber _offset;

        public CSVGStopElement(String prefix, String localName, String namespaceURI, XmlDocument doc)
            : base(prefix, localName, namespaceURI, doc) {
            _offset = new CSVGAnimatedNumber();
        }

        bool DOM.IXmlElement.IsEmpty {
            get {
                return IsEmpty;
            }
            set {
                IsEmpty = value;
            }
        }

        internal override SVGResult LoadSVGElementFromXMLNode(String attrName, String attrValue) {
            try {
                switch (attrName) {
                case "offset":
                    // A percent sign marks a percentage and is divided by 100, so "50%" becomes 50
                    // and then 0.5, while "0.5" is taken as is; no clamping to 0..1 is done here.
                    if (attrValue.IndexOf('%') != -1) {
                        _offset.baseVal = Convert.ToSingle(attrValue.Replace("%", ""), CultureInfo.InvariantCulture);
                        _offset.baseVal /= 100.0F;
                    } else {
                        _offset.baseVal = Convert.ToSingle(attrValue, CultureInfo.InvariantCulture);
                    }
                    // Loading sets both values, so the animated offset starts out equal to the
                    // offset in the document.
                    _offset.animVal = _offset.baseVal;
                    break;

                default:
                    return base.LoadSVGElementFromXMLNode(attrName, attrValue);
                }
            } catch (Exception e) {
                this.LastException = e;
                return SVGResult.Exception;
            }

            return SVGResult.OK;
        }

        internal override bool LoadValueOnNodeChange(String attributeName, String attributeValue) {
            try {
                switch (attributeName) {
                case "offset":
                    if (attributeValue.IndexOf('%') != -1) {
                        // Animation updates change only animVal, leaving baseVal as loaded; the
                        // same percentage rule as on load applies.
                        _offset.animVal = Convert.ToSingle(attributeValue.Replace("%", ""), CultureInfo.InvariantCulture);
                        _offset.animVal /= 100F;
                    } else {
                        _offset.animVal = Convert.ToSingle(attributeValue, CultureInfo.InvariantCulture);
                    }
                    break;

                default:
                    return base.LoadValueOnNodeChange(attributeName, attributeValue);
                }
            } catch (Exception e) {
                this.LastException = e;
                return false;
            }

            return true;
        }

        internal override void Reset() {
            base.Reset();

            // Each child that is a CSVGElement is reset after the stop itself; other nodes, such
            // as text, are skipped.
            foreach (XmlNode n in this.ChildNodes) {
                CSVGElement e = n as CSVGElement;
                if (e != null) {
                    e.Reset();
                }
            }
        }

        public ISvgAnimatedNumber offset {
            get {
                return _offset;
            }
        }
    }
}
