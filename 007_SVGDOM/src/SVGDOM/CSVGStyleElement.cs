namespace SVGDOM {
    using System;
    using System.Xml;
    using System.Runtime.InteropServices;
    using System.Windows.Forms;

    using SVGDOM;
    using W3C.SVG;
    using W3C.DOM;
    using DOM;

    /// <summary>
    /// Represents the SVG &lt;style&gt; element
    /// </summary>
    /// <include file='report.xml' path='report/functions[@name="CSVGStyleElement"]/*' />
    [ComVisible(false)]
    internal class CSVGStyleElement : CSVGElement, ISvgStyleElement {
        public CSVGStyleElement(String prefix, String localName, String namespaceURI, XmlDocument doc)
            : base(prefix, localName, namespaceURI, doc) {
        }

        bool DOM.IXmlElement.IsEmpty {
            get {
                return IsEmpty;
            }
            set {
                IsEmpty = value;
            }
        }

        internal override void Reset() {
            base.Reset();
        }
    }
}
