/*
 * Models an SVG page as a group element; parsing is delegated entirely to the group class, and
 * reset also resets its child elements.
 */
using System;
using System.Xml;
using System.Drawing.Drawing2D;

namespace SVGDOM
{
    class CSVGPageElement : CSVGGElement, ISvgPageElement, DOM.IXmlElement
    {
        public CSVGPageElement(String prefix, String localName, String namespaceURI, XmlDocument doc)
            : base(prefix, localName, namespaceURI, doc)
        {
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
        /// Every attribute goes to the group class. A non-OK result is passed back unchanged, and
        /// an exception is stored in LastException and reported as SVGResult.Exception.
        /// </summary>
        internal override SVGResult LoadSVGElementFromXMLNode(string attrName, string attrValue)
        {
            try
            {
                SVGResult rtn = base.LoadSVGElementFromXMLNode(attrName, attrValue);
                if (rtn != SVGResult.OK)
                    return rtn;
            }
            catch (Exception err)
            {
                LastException = err;
                return SVGResult.Exception;
            }
            return SVGResult.OK;
        }

        /// <summary>
        /// Resets the group state first, then each child that is a CSVGElement.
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

        #endregion
    }
}
