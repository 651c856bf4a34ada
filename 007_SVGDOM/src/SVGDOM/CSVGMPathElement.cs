/*
 * Models an SVG mpath element, which holds only an animated href string. Parsing stores the
 * reference as the base value, and Reset copies it into the animated value after resetting the
 * element's children.
 */
using System;
using System.Xml;

namespace SVGDOM
{
    class CSVGMPathElement : CSVGVisibleShape, ISvgMPathElement, DOM.IXmlElement
    {
        /// <summary>
        /// Base value set when parsing; the animated value is copied from it on Reset.
        /// </summary>
        private CSVGAnimatedString _href;

        public CSVGMPathElement(String prefix, String localName, String namespaceURI, XmlDocument doc)
            : base(prefix, localName, namespaceURI, doc)
        { _href = new CSVGAnimatedString(); }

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

        #region ISvgElement Members

        /// <summary>
        /// Both the plain "href" and the "xlink:href" names feed the same base value. Other names
        /// go to the base class, and exceptions are stored in LastException and reported as
        /// SVGResult.Exception.
        /// </summary>
        internal override SVGResult LoadSVGElementFromXMLNode(string attrName, string attrValue)
        {
            try
            {
                switch (attrName)
                {
                    case "href":
                    case "xlink:href":
                        _href.baseVal = attrValue;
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

        internal override void Reset()
        {
            base.Reset();
            foreach (XmlNode node in this.ChildNodes)
            {
                CSVGElement element = node as CSVGElement;
                if (element != null)
                    element.Reset();
            }
            // Done after the children are reset; it restores the animated reference from the
            // parsed one.
            this._href.animVal = this._href.baseVal;
        }

        #endregion

        #region ISvgMPathElement Members

        public ISvgAnimatedString href
        {
            get { return _href; }
        }

        #endregion
    }
}
