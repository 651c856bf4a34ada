/*
 * Drives an SVG set animation by writing a fixed value into one attribute of a target element.
 * Begin and dur are stored on a scaled time line, and UpdateTarget, called each tick, compares the
 * scaled current time against them. It counts completed iterations against repeatCount, then
 * pushes either the literal to value or a value resolved from a data-service element. endElement
 * writes the target's saved initial value back.
 */
namespace SVGDOM {
    using System;
    using System.Drawing.Drawing2D;
    using System.Runtime.InteropServices;
    using System.Windows.Forms;
    using System.Xml;


    using DOM;

    /// <summary>
    /// Represents the SVG &lt;set&gt; element
    /// </summary>
    /// <include file='report.xml' path='report/functions[@name="CSVGSetElement"]/*' />
    [ComVisible(false)]
    internal class CSVGSetElement : CSVGAnimationElement, ISvgSetElement, IElementTimeControl {

        /// <summary>
        /// Number of whole durations elapsed since begin; UpdateTarget compares it with repeatCount
        /// to decide when the set stops applying.
        /// </summary>
        private int _iterationCount;

        internal CSVGSetElement(String prefix, String localName, String namespaceURI, XmlDocument doc)
            : base(prefix, localName, namespaceURI, doc) {
            _iterationCount = 0;
        }

        bool DOM.IXmlElement.IsEmpty {
            get {
                return IsEmpty;
            }
            set {
                IsEmpty = value;
            }
        }

        /// <summary>
        /// Ends the animation and resets the target attribute
        /// to its initial value.
        /// </summary>
        public override bool endElement() {
            // Base end logic runs before the target attribute is put back to the value it held
            // when the animation began.
            base.endElement();
            ((CSVGElement)this.targetElement).LoadValueOnNodeChange(this.attributeName.animVal, this._initialTargetAttributeValue);

            return true;
        }

        /// <summary>
        /// If the value is received on construction, it's better to parse it according to types.
        /// </summary>
        /// <param name="attributeName">Attribute name</param>
        /// <param name="attributeValue">Attribute value</param>

        internal override bool LoadValueOnNodeChange(String attributeName, String attributeValue) {
            base.LoadValueOnNodeChange(attributeName, attributeValue);

            switch (attributeName) {
            case "begin":
                // Parsed time values are scaled by 1000, the same factor UpdateTarget applies to
                // getCurrentTime(), so begin, dur and current time share one unit; a parsed 2
                // becomes 2000.
                _beginValue = CSVGParse.ExtractTimeValues(attributeValue) * 1000f;
                break;
            case "dur":
                _durationValue = CSVGParse.ExtractTimeValues(attributeValue) * 1000f;
                break;

            case "to":
                this.to.animVal = attributeValue;
                break;
            }

            return true;
        }

        internal override void Reset() {
            base.Reset();
            this._durationValue = CSVGParse.ExtractTimeValues(dur.animVal) * 1000f;
        }

        /// <summary>
        /// This function uses global tick counter to update animated attribute value.
        /// </summary>
        public override bool UpdateTarget() {
            if (!this._animationStarted)
                return false;

            float atFrom = _beginValue;
            float time = getCurrentTime() * 1000f;
            // Before the begin offset nothing is written, but the method still returns true.
            if (time >= atFrom) {
                time -= atFrom;
                if (!this._endsOnEvent) {
                    if (this._durationValue != 0f) {
                        // Example: begin 2000, scaled current time 7000 and duration 2000 give
                        // (7000-2000)/2000 = 2.5, floored to iteration 2.
                        _iterationCount = Convert.ToInt32(Math.Floor(time / this._durationValue));
                    } else {
                        // With a zero duration the count cannot come from elapsed time, so it
                        // grows by one on each UpdateTarget call instead.
                        _iterationCount++;
                    }
                }
                time = time / _durationValue;
                time -= (float)Math.Floor(time);
                // An empty or "indefinite" repeatCount never stops the set. Otherwise its floored
                // value, parsed with invariant culture, is the last allowed iteration: repeatCount
                // 2 keeps writing at iteration 2 and returns false from iteration 3.
                if (repeatCount.animVal != "indefinite" && repeatCount.animVal.Length != 0) {
                    int intPart = (int)Math.Floor(Convert.ToDouble(repeatCount.animVal, System.Globalization.CultureInfo.InvariantCulture));
                    if (intPart < _iterationCount) {
                        return false;
                    }
                }
                // A to value starting with '{' names the id of a data-service element rather than
                // a literal value, as in {feed} for the element with id feed.
                if (to.animVal[0] != '{') {
                    ((CSVGElement)this.targetElement).LoadValueOnNodeChange(this.attributeName.animVal, this.to.animVal);
                } else {
                    // Let's find the data service
                    String to_id = this.to.animVal.Replace("{", "").Replace("}", "");
                    XmlElement _dataServiceElement = null;

                    // wr:webrequest elements are searched first, and ac:assemblycall elements only
                    // if none matches; the first element whose id matches wins.
                    foreach (XmlNode n in this.OwnerDocument.GetElementsByTagName("wr:webrequest")) {
                        if (n.Attributes["id"].Value == to_id) {
                            _dataServiceElement = n as XmlElement;
                            break;
                        }
                    }

                    if (_dataServiceElement == null) {
                        foreach (XmlNode n in this.OwnerDocument.GetElementsByTagName("ac:assemblycall")) {
                            if (n.Attributes["id"].Value == to_id) {
                                _dataServiceElement = n as XmlElement;
                                break;
                            }
                        }
                    }

                    if (_dataServiceElement == null) {
                        return false;
                    }

                    // The matched element must also be a DataService to be resolved; otherwise
                    // nothing is written and true is still returned.
                    SVGDOM.Internal.DataService DataService = _dataServiceElement as SVGDOM.Internal.DataService;
                    if (DataService != null) {
                        String retVal = DataService.Resolve();

                        // A null or empty resolved value leaves the target attribute unchanged.
                        if (retVal != null && retVal.Length > 0) {
                            ((CSVGElement)this.targetElement).LoadValueOnNodeChange(this.attributeName.animVal, retVal);
                        }

                        _dataServiceElement = null;
                    }
                }
            }

            return true;
        }
    }
}
