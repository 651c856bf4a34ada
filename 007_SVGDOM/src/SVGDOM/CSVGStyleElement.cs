/*
 * Exposes the SVG style element's media, title, type and xml:space properties by reading and
 * writing the element's own XML attributes directly. It therefore keeps no state of its own, and
 * attribute changes made through the DOM show up at once.
 */
namespace SVGDOM {
    using System;
    using System.Xml;
    using System.Runtime.InteropServices;
    using System.Windows.Forms;

    using SVGDOM;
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

        public string media {
            get {
                // XmlElement.GetAttribute returns an empty string when the attribute is absent, so
                // an unset media reads as "" rather than null.
                return GetAttribute("media");
            }
            set {
                SetAttribute("media", value);
            }
        }

        public string title {
            get {
                return GetAttribute("title");
            }
            set {
                SetAttribute("title", value);
            }
        }

        public string type {
            get {
                return GetAttribute("type");
            }
            set {
                SetAttribute("type", value);
            }
        }

        public string xmlspace {
            get {
                // The attribute is looked up by its qualified name xml:space.
                return GetAttribute("xml:space");
            }
            set {
                SetAttribute("xml:space", value);
            }
        }

        /// <summary>
        /// Adds nothing to the base reset; the style properties are read live from attributes and
        /// hold nothing to reset.
        /// </summary>
        internal override void Reset() {
            base.Reset();
        }
    }
}
