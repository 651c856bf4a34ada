/*
 * Holds one bounding rectangle for a locatable SVG element and exposes it two ways: the bounds
 * property reads and writes it directly, while getBBox copies its values into a new SVG rect. Most
 * other interface members are placeholders that return null or true, or discard what is assigned.
 */
using System.Xml;
using System.Drawing;
using SVGDOM.Internal;
namespace SVGDOM
{
    class CSVGLocatableObject:CSVGStylableObject, ISvgLocatable, 
        ISvgExternalResourcesRequired, ISvgLangSpace, ISvgTests, VisibleShape
    {
        /// <summary>
        /// Shared by bounds and getBBox. It starts as an empty rectangle at the origin and changes
        /// only through the bounds setter or subclasses.
        /// </summary>
        protected RectangleF _bbox;
        #region methods
        internal CSVGLocatableObject(string prefix, string localName, string namespaceURI, System.Xml.XmlDocument doc)
            : base(prefix, localName, namespaceURI, doc)
        {
            _bbox = new RectangleF();
        }

        #region ISvgLocatable
        public virtual ISvgRect getBBox()
        {
            // RectangleF is a value type and each coordinate is assigned separately, so later
            // changes to bounds do not reach a rect that was already returned.
            ISvgRect rect = OwnerSVGElement.createSVGRect();
            rect.x = _bbox.X;
            rect.y = _bbox.Y;
            rect.height = _bbox.Height;
            rect.width = _bbox.Width;
            return rect;
        }

        public ISvgMatrix getCTM()
        {
            return null;
        }

        public ISvgMatrix getScreenCTM()
        {
            return null;
        }

        public ISvgMatrix getTransformToElement(ISvgElement element)
        {
            return null;
        }
        #endregion

        #region ISvgTests

        /// <summary>
        /// Any extension name, including null, is reported as supported.
        /// </summary>
        public bool hasExtension(string extension)
        {
            return true;
        }

        #endregion
        #endregion

        #region VisibleShape Implementation
        public RectangleF bounds
        {
            get { return _bbox; }
            set { _bbox = value; }
        }
        #endregion
        #region ISvgExternalResourcesRequired Members

        public ISvgAnimatedBoolean externalResourcesRequired
        {
            get { return null; }
        }

        #endregion

        #region ISvgLocatable Members


        public ISvgElement farthestViewportElement
        {
            get { return null; }
        }

        public ISvgElement nearestViewportElement
        {
            get { return null; }
        }

        #endregion

        #region ISvgTests Members

        public ISvgStringList requiredExtensions
        {
            get { return null; }
        }

        public ISvgStringList requiredFeatures
        {
            get { return null; }
        }

        public ISvgStringList systemLanguage
        {
            get { return null; }
        }

        #endregion

        #region ISvgLangSpace Members

        public string xmllang
        {
            get
            {
                return null;
            }
            // The assigned value is dropped, so reading xmllang afterwards still gives null.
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
