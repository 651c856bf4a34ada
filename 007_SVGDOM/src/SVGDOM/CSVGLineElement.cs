/*
 * Models an SVG line whose four endpoint coordinates are animated lengths: parsing fills their
 * base values, runtime attribute changes write their animated values, and Reset copies base back
 * into animated. Drawing, hit testing, the bounding box and the cached path all read the animated
 * values. SetBoundingBox is re-run after each change or reset, and PointInElement uses that box as
 * a quick reject before an exact stroke test. A mutex guards the lazy creation of the cached
 * GraphicsPath.
 */
using System;
using System.Xml;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace SVGDOM
{
    class CSVGLineElement : CSVGVisibleShape, ISvgLineElement, DOM.IXmlElement, SVGDOM.Extended.MouseEvents, SVGDOM.Internal.ICachedPath
    {
        /// <summary>
        /// Endpoint lengths, each built in the constructor with the X or Y orientation of the axis
        /// it measures.
        /// </summary>
        private ISvgAnimatedLength _x1;
        private ISvgAnimatedLength _x2;
        private ISvgAnimatedLength _y1;
        private ISvgAnimatedLength _y2;
        /// <summary>
        /// Held by AssembledPath around the check-and-create of the cached path.
        /// </summary>
        internal System.Threading.Mutex mutexPointInElem;

        public CSVGLineElement(String prefix, String localName, String namespaceURI, XmlDocument doc)
            : base(prefix, localName, namespaceURI, doc)
        {
            this.mutexPointInElem = new System.Threading.Mutex();
            _x1 = new CSVGAnimatedLength(_ownerSVGElement, SVGOrientation.SVG_ORIENTATION_X);
            _x2 = new CSVGAnimatedLength(_ownerSVGElement, SVGOrientation.SVG_ORIENTATION_X);
            _y1 = new CSVGAnimatedLength(_ownerSVGElement, SVGOrientation.SVG_ORIENTATION_Y);
            _y2 = new CSVGAnimatedLength(_ownerSVGElement, SVGOrientation.SVG_ORIENTATION_Y);
        }

        #region ISvgLineElement Members

        public ISvgAnimatedLength x1
        {
            get
            {
                return _x1;
            }
        }

        public ISvgAnimatedLength x2
        {
            get
            {
                return _x2;
            }
        }

        public ISvgAnimatedLength y1
        {
            get
            {
                return _y1;
            }
        }

        public ISvgAnimatedLength y2
        {
            get
            {
                return _y2;
            }
        }

        #endregion

        #region ISvgElement Members

        /// <summary>
        /// Parse-time loading only sets base values and leaves the animated values and the bounding
        /// box untouched; Reset is what copies base into animated. Unknown names go to the base
        /// class. Any exception is stored in LastException and reported as SVGResult.Exception
        /// instead of being thrown.
        /// </summary>
        internal override SVGResult LoadSVGElementFromXMLNode(string attrName, string attrValue)
        {
            try
            {
                switch (attrName)
                {
                    case "x1":
                        _x1.baseVal.valueAsString = attrValue;
                        break;
                    case "y1":
                        _y1.baseVal.valueAsString = attrValue;
                        break;
                    case "x2":
                        _x2.baseVal.valueAsString = attrValue;
                        break;
                    case "y2":
                        _y2.baseVal.valueAsString = attrValue;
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
        /// The base class sees every change first. Coordinate changes go to animVal only, so
        /// baseVal keeps the parsed value for Reset to restore. Always returns true.
        /// </summary>
        internal override bool LoadValueOnNodeChange(string attributeName, string attributeValue)
        {
            base.LoadValueOnNodeChange(attributeName, attributeValue);

            switch (attributeName)
            {
                case "x1":
                    // The value is parsed as a length string, so a value with units such as
                    // "10px" is accepted.
                    _x1.animVal.valueAsString = attributeValue;
                    break;
                case "y1":
                    _y1.animVal.valueAsString = attributeValue;
                    break;
                case "x2":
                    _x2.animVal.valueAsString = attributeValue;
                    break;
                case "y2":
                    _y2.animVal.valueAsString = attributeValue;
                    break;
            }
            
            // The box is rebuilt on every change, even for attributes that are not coordinates.
            // The cached path is cleared here, so AssembledPath rebuilds it from the new values.
            if (_graphicspath != null)
            {
                _graphicspath.Dispose();
                _graphicspath = null;
            }
            SetBoundingBox();
            return true;
        }

        /// <summary>
        /// Skipped when either Display or Visibility is hidden. The element's transforms are
        /// applied first, so children, the line and its markers are all drawn in its own space, and
        /// the saved state is restored at the end.
        /// </summary>
        internal override void OnDraw(Graphics g)
        {
            if (Display != objectVisibilityType.VISIBILITY_HIDDEN &&
                Visibility != objectVisibilityType.VISIBILITY_HIDDEN)
            {
                GraphicsState gs = ApplyTransforms(this, g);
                if (this.HasChildNodes)
                    Draw(this, g);

                // With no pen the line itself is not drawn, but the markers below are still
                // checked and drawn.
                Pen p = this.GetPen(this);
                if (p != null)
                    g.DrawLine(p, x1.animVal.value, y1.animVal.value, x2.animVal.value, y2.animVal.value);

                // In both marker calls the second point is the endpoint the attribute names and
                // the first is the opposite end, so marker-start passes (x2,y2) then (x1,y1) and
                // marker-end the reverse; 0 and 1 select start and end.
                if (HasAttribute("marker-start"))
                    AddMarkers(g, this, 0, new PointF(x2.animVal.value, y2.animVal.value), new PointF(x1.animVal.value, y1.animVal.value));
                if (HasAttribute("marker-end"))
                    AddMarkers(g, this, 1, new PointF(x1.animVal.value, y1.animVal.value), new PointF(x2.animVal.value, y2.animVal.value));

                if (gs != null)
                    g.Restore(gs);
            }
        }

        /// <summary>
        /// The point is first mapped into the element's own space. It is then tested against the
        /// bounding box grown by half the stroke width, then against the stroked outline, then
        /// against the path fill. Example: line (0,0)-(10,0) with stroke 4 gives a box of height 0
        /// and half = 2, so (5,1) passes the box and lies inside the 4-wide outline, giving true.
        /// (5,3) fails because 3 &gt; 0 + 0 + 2. On an exception the current value of OK, normally
        /// false, is returned.
        /// </summary>
        public override bool PointInElement(PointF pt)
        {
            bool OK = false;

            try
            {
                pt = this.TransformPoint(pt);

                // The box is widened by half the stroke width, so a horizontal or vertical line
                // with a box of zero height or width can still reach the outline test.
                float half = this.StrokeWidth / 2;
                if (pt.X < this._bbox.X - half || pt.X > this._bbox.X + this._bbox.Width + half ||
                    pt.Y < this._bbox.Y - half || pt.Y > this._bbox.Y + this._bbox.Height + half)
                {
                    return false;
                }
                else
                {
                    // A fresh path is built for every test from the current animated values rather
                    // than taken from the AssembledPath cache.
                    GraphicsPath gp = new GraphicsPath();
                    gp.AddLine(_x1.animVal.value, _y1.animVal.value, _x2.animVal.value, _y2.animVal.value);

                    // The pen colour does not matter here; only the width sets how far from the
                    // line a hit may be.
                    Pen p = new Pen(Color.Black, this.StrokeWidth);
                    OK = gp.IsOutlineVisible(pt, p);
                    p.Dispose();

                    if (!OK)
                    {
                        OK = gp.IsVisible(pt);
                        if (!OK)
                        {
                            return OK;
                        }
                    }

                    return true;
                }
            }
            catch (Exception err)
            {
                string msg = err.Message;
            }

            return OK;
        }

        /// <summary>
        /// Restores the animated coordinates from their base values, drops the cached path and
        /// rebuilds the box from the restored values. It then resets every child that is a
        /// CSVGElement.
        /// </summary>
        internal override void Reset()
        {
            base.Reset();

            _x1.animVal.value = _x1.baseVal.value;
            _y1.animVal.value = _y1.baseVal.value;
            _x2.animVal.value = _x2.baseVal.value;
            _y2.animVal.value = _y2.baseVal.value;

            if (_graphicspath != null)
            {
                _graphicspath.Dispose();
                _graphicspath = null;
            }

            this.SetBoundingBox();

            foreach (XmlNode node in this.ChildNodes)
            {
                CSVGElement element = node as CSVGElement;
                if (element != null)
                    element.Reset();
            }
        }

        /// <summary>
        /// The box takes the smaller coordinate on each axis as its origin and the absolute
        /// difference as its size. Example: (10,2)-(4,8) gives X 4, Y 2, Width 6, Height 6. A
        /// vertical or horizontal line gets a width or height of 0.
        /// </summary>
        private void SetBoundingBox()
        {
            if (_x1.animVal.value < _x2.animVal.value)
                _bbox.X = _x1.animVal.value;
            else
                _bbox.X = _x2.animVal.value;
            if (_y1.animVal.value < _y2.animVal.value)
                _bbox.Y = _y1.animVal.value;
            else
                _bbox.Y = _y2.animVal.value;
            _bbox.Width = Math.Abs(_x1.animVal.value - _x2.animVal.value);
            _bbox.Height = Math.Abs(_y1.animVal.value - _y2.animVal.value);
        }
        /// <summary>
        /// Cached path owned by this element; it is disposed whenever it is cleared.
        /// </summary>
        private GraphicsPath _graphicspath;
        /// <summary>
        /// The path is built lazily from the animated values at the time of the first call, and it
        /// is rebuilt only after Reset or a runtime attribute change has cleared it.
        /// </summary>
        public GraphicsPath AssembledPath
        {
            get
            {
                // The lock spans only the null check and the creation, so two threads cannot both
                // build the path; the reference is read after release.
                mutexPointInElem.WaitOne();
                try
                {
                    if (this._graphicspath == null)
                    {
                        this._graphicspath = new GraphicsPath();
                        this._graphicspath.AddLine(_x1.animVal.value, _y1.animVal.value, _x2.animVal.value, _y2.animVal.value);
                    }
                }
                finally
                {
                    mutexPointInElem.ReleaseMutex();
                }
                return this._graphicspath;
            }
        }
        #endregion

        #region IXnlElement members

        /// <summary>
        /// Forwards the interface's IsEmpty to the inherited property.
        /// </summary>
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
    }
}
