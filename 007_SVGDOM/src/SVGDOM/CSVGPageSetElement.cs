/*
 * Models an SVG pageSet as a group that holds a reference string. Parsing stores the reference as
 * the base value, and Reset and "href" changes set the animated value. Drawing looks up the
 * element whose id equals the animated reference and draws it only if it is a CSVGPageElement,
 * inside this element's transforms.
 */
using System;
using System.Xml;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace SVGDOM
{
    class CSVGPageSetElement : CSVGGElement, ISvgPageSetElement, DOM.IXmlElement
    {
        private ISvgAnimatedString _href;

        public CSVGPageSetElement(String prefix, String localName, String namespaceURI, XmlDocument doc)
            : base(prefix, localName, namespaceURI, doc)
        { _href = new CSVGAnimatedString(); }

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
        /// "href", "ref" and "xlink:href" all set the same base reference. Other names go to the
        /// group class, and exceptions are stored in LastException and reported as
        /// SVGResult.Exception.
        /// </summary>
        internal override SVGResult LoadSVGElementFromXMLNode(string attrName, string attrValue)
        {
            try
            {
                switch (attrName)
                {
                    case "href":
                    case "ref":
                    case "xlink:href":
                        this._href.baseVal = attrValue;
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
        /// The group class handles every change first; only the plain "href" name also updates the
        /// animated reference. Always returns true.
        /// </summary>
        internal override bool LoadValueOnNodeChange(string attributeName, string attributeValue)
        {
            base.LoadValueOnNodeChange(attributeName, attributeValue);
            switch (attributeName)
            {
                case "href":
                    this._href.animVal = attributeValue;
                    break;
            }
            return true;
        }

        /// <summary>
        /// The drawn content is the page found by id, not this element's own children. When the id
        /// matches no element, or matches one that is not a page, nothing is drawn.
        /// </summary>
        internal override void OnDraw(System.Drawing.Graphics g)
        {
            GraphicsState gs = this.ApplyTransforms(this, g);

            CSVGPageElement page = this.OwnerDocument.GetElementById(Ref.animVal) as CSVGPageElement;
            if (page != null)
            {
                this.Draw(page, g);
            }
            // Restored whether or not a page matched, so later siblings keep their own transform.
            if (gs != null)
                g.Restore(gs);
        }

        internal override void Reset()
        {
            base.Reset();
            this._href.animVal = this._href.baseVal;

            foreach (XmlNode node in this.ChildNodes)
            {
                CSVGElement element = node as CSVGElement;
                if (element != null)
                    element.Reset();
            }
        }

        #endregion

        #region ISvgPageSetElement Members

        /// <summary>
        /// Same object as the href field, exposed under the pageSet interface name.
        /// </summary>
        public ISvgAnimatedString Ref
        {
            get { return this._href; }
        }

        #endregion
    }
}
