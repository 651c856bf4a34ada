/*
 * Models an SVG metadata element; it adds nothing beyond the base element except resetting its
 * child elements after its own reset.
 */
using System;
using System.Xml;

namespace SVGDOM
{
    class CSVGMetadataElement : CSVGElement, ISvgMetadataElement, DOM.IXmlElement
    {
        public CSVGMetadataElement(String prefix, String localName, String namespaceURI, XmlDocument doc)
            : base(prefix, localName, namespaceURI, doc)
        { }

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

        /// <summary>
        /// Resets the base state first, then each child that is a CSVGElement.
        /// </summary>
        internal override void Reset()
        {
            base.Reset();

            foreach (XmlNode node in this.ChildNodes)
            {
                CSVGElement element = node as CSVGElement;
                if (element != null)
                    element.Reset();
            }
        }
    }
}
