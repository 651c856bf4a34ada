/*
 * Parses the SVG transform attribute into transform lists and turns the working list into a GDI+
 * Matrix that drawing and point mapping use. The attribute loaded from XML goes into baseVal.
 * Reset rebuilds animVal from baseVal, and a later attribute change reparses straight into
 * animVal; both paths then call SetMatrix, so the cached matrix reflects animVal only after one of
 * them has run. TransformPoint uses the inverse of that cached matrix, while ApplyTransforms
 * ignores the cache and composes a node's animVal list onto a Graphics object directly.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.Collections.Specialized;
using System.Drawing.Drawing2D;
using System.Drawing;
using System.Globalization;
namespace SVGDOM
{
    class CSVGTransformableObject : CSVGLocatableObject, ISvgTransformable
    {
        /// <summary>
        /// Product of every animVal transform, rebuilt only by SetMatrix. GetMatrix hands out this
        /// same instance, not a copy.
        /// </summary>
        private Matrix _matrix;

        /// <summary>
        /// baseVal keeps what was parsed from the markup; animVal is the working list that
        /// SetMatrix and ApplyTransforms read.
        /// </summary>
        protected ISvgAnimatedTransformList _transform;

        #region methods
        
        public CSVGTransformableObject(string prefix, string localName, string namespaceURI, System.Xml.XmlDocument doc):
            base (prefix, localName, namespaceURI, doc)
        {
            _transform = new CSVGAnimatedTransformList();
            _matrix = new Matrix();
        }

        /// <summary>
        /// Returns null when the node is not transformable or its list is empty, so nothing is
        /// saved in that case. Otherwise the caller receives the saved state and should pass it to
        /// Graphics.Restore after drawing to undo the change.
        /// </summary>
        protected GraphicsState ApplyTransforms(XmlNode node, Graphics g)
        {
            GraphicsState state = null;
            if (node is ISvgTransformable)
            {
                ISvgTransformable transformable = node as ISvgTransformable;
                ulong iTransforms = transformable.transform.animVal.numberOfItems;
                if (iTransforms == 0)
                    return state;
                state = g.Save();
                // Starts from the Graphics object's current transform, so the node's transforms
                // stack on whatever is already set.
                Matrix matrix = g.Transform;
                try
                {
                    for (ulong i = 0; i < iTransforms; i++)
                    {
                        ISvgTransform transform = transformable.transform.animVal.getItem(i);
                        // Matrix.Multiply prepends by default, so a later item in the list acts on
                        // points before an earlier one, matching the right-to-left reading of an
                        // SVG transform list.
                        matrix.Multiply(new Matrix(transform.matrix.a,
                            transform.matrix.b, transform.matrix.c,
                            transform.matrix.d, transform.matrix.e, transform.matrix.f));
                    }
                }
                catch (System.Exception ex)
                {
                    // A failure while composing yields null; a failure while assigning the result
                    // still returns the saved state.
                    return null;
                }
                try
                {
                    g.Transform = matrix;
                }
                catch (System.Exception exp)
                {
                    return state;
                }
            }
            return state;
        }
        internal Matrix GetMatrix()
        {
            return _matrix;
        }
        #region Inherited abstract methods
        internal override SVGResult LoadSVGElementFromXMLNode(string attrName, string attrValue)
        {
            SVGResult enResult = SVGResult.OK;

            try
            {
                switch (attrName)
                {
                    case "transform":
                        // Only the transform attribute is handled here, and it goes into baseVal.
                        // The cached matrix is not updated until Reset or a node change calls
                        // SetMatrix.
                        LoadValuesFromTransform(Convert.ToString(attrValue),
                            _transform.baseVal as CSVGTransformList
                            );
                        break;
                    default:
                        return base.LoadSVGElementFromXMLNode(attrName, attrValue);
                }

            }
            catch (Exception ex)
            {
                // The exception is kept in LastException so the caller can see why
                // SVGResult.Exception came back.
                LastException = ex;
                return SVGResult.Exception;
            }

            return enResult;
        }
        internal override bool LoadValueOnNodeChange(string attributeName, string attributeValue)
        {
            // The base class processes the change first. Its return value is ignored, and true is
            // returned for every attribute.
            base.LoadValueOnNodeChange(attributeName, attributeValue);
            switch (attributeName)
            {
                case "transform":
                    // animVal is cleared and reparsed from the new text while baseVal keeps the
                    // original, so a later Reset restores the markup's transforms.
                    _transform.animVal.clear();
                    LoadValuesFromTransform(Convert.ToString(attributeValue),
                        _transform.animVal as CSVGTransformList
                        );

                    SetMatrix();

                    break;
                default:
                    break;
            }
            return true;
        }
        #endregion
        
        #region Transform Functions

        /// <summary>
        /// Splitting on ')' leaves one 'name(args' piece per function. For "translate(10,20)
        /// scale(2)" the pieces are "translate(10,20", " scale(2" and an empty tail that is
        /// skipped; the first gives arguments 10 and 20, the second gives 2. An unknown name
        /// returns BadSVG at once, and functions parsed before it stay appended to the list.
        /// </summary>
        protected SVGResult LoadValuesFromTransform(string styleString, CSVGTransformList transformList)
        {
            SVGResult enResult = SVGResult.OK;
            foreach (string v in styleString.Split(')'))
            {
                CSVGTransform transform = new CSVGTransform();
                SVGTransformType enType;
                string trimVal = v.Trim();
                if (trimVal.Length == 0)
                    continue;
                // A comma separating two functions stays at the start of the next piece and is
                // removed here.
                if (trimVal[0] == ',')
                    trimVal = trimVal.Remove(0, 1).TrimStart();
                // Each name must appear at the very start of the piece. index then points just
                // past the name, at the opening parenthesis.
                int index = trimVal.IndexOf("translate");
                if (index == 0) { index += 9; enType = SVGTransformType.SVG_TRANSFORM_TRANSLATE; }
                else
                {
                    index = trimVal.IndexOf("scale");
                    if (index == 0) { index += 5; enType = SVGTransformType.SVG_TRANSFORM_SCALE; }
                    else
                    {
                        index = trimVal.IndexOf("rotate");
                        if (index == 0) { index += 6; enType = SVGTransformType.SVG_TRANSFORM_ROTATE; }
                        else
                        {
                            index = trimVal.IndexOf("skewX");
                            if (index == 0) { index += 5; enType = SVGTransformType.SVG_TRANSFORM_SKEWX; }
                            else
                            {
                                index = trimVal.IndexOf("skewY");
                                if (index == 0) { index += 5; enType = SVGTransformType.SVG_TRANSFORM_SKEWY; }
                                else
                                {
                                    index = trimVal.IndexOf("matrix");
                                    if (index == 0) { index += 6; enType = SVGTransformType.SVG_TRANSFORM_MATRIX; }
                                    else return SVGResult.BadSVG;
                                }
                            }
                        }
                    }
                }

                // Commas become spaces and the parenthesis is dropped, so "(10, 20" and "(10 20"
                // both yield "10" and "20". The empty entries left by repeated spaces are filtered
                // out below.
                string[] ss = trimVal.Substring(index).Replace(",", " ").Replace("(", "").Trim().Split(' ');
                StringCollection strColl = new StringCollection();
                foreach (string str in ss)
                {
                    if (str.Length != 0) strColl.Add(str);
                }
                try
                {

                    // This first pass only rejects missing arguments: matrix needs exactly six
                    // values, and every other function needs at least one.
                    switch (enType)
                    {
                        case SVGTransformType.SVG_TRANSFORM_UNKNOWN:
                            return SVGResult.BadSVG;
                        case SVGTransformType.SVG_TRANSFORM_MATRIX:
                            if (strColl.Count != 6)
                                return SVGResult.BadSVG;
                            break;
                        case SVGTransformType.SVG_TRANSFORM_TRANSLATE:
                            if (strColl.Count == 0)
                                return SVGResult.BadSVG;
                            break;
                        case SVGTransformType.SVG_TRANSFORM_SCALE:
                            if (strColl.Count == 0)
                                return SVGResult.BadSVG;
                            break;
                        case SVGTransformType.SVG_TRANSFORM_ROTATE:
                            if (strColl.Count == 0)
                                return SVGResult.BadSVG;
                            break;
                        case SVGTransformType.SVG_TRANSFORM_SKEWX:
                            if (strColl.Count == 0)
                                return SVGResult.BadSVG;
                            break;
                        case SVGTransformType.SVG_TRANSFORM_SKEWY:
                            if (strColl.Count == 0)
                                return SVGResult.BadSVG;
                            break;
                        default:
                            return SVGResult.BadSVG;
                    }
                    switch (enType)
                    {
                        case SVGTransformType.SVG_TRANSFORM_MATRIX:
                            {
                                // Values map in order to a through f. InvariantCulture means '.'
                                // is the decimal separator in any locale, and a malformed number
                                // throws a FormatException that the catch below turns into
                                // SVGResult.Exception.
                                CSVGMatrix csvgMatrix = new CSVGMatrix(
                                    Convert.ToSingle(strColl[0], CultureInfo.InvariantCulture),
                                    Convert.ToSingle(strColl[1], CultureInfo.InvariantCulture),
                                    Convert.ToSingle(strColl[2], CultureInfo.InvariantCulture),
                                    Convert.ToSingle(strColl[3], CultureInfo.InvariantCulture),
                                    Convert.ToSingle(strColl[4], CultureInfo.InvariantCulture),
                                    Convert.ToSingle(strColl[5], CultureInfo.InvariantCulture));
                                if (strColl.Count > 6)
                                {
                                    return SVGResult.BadSVG;
                                }
                                transform.setMatrix(csvgMatrix);
                            }
                            break;
                        case SVGTransformType.SVG_TRANSFORM_TRANSLATE:
                            {
                                float x = Convert.ToSingle(strColl[0], CultureInfo.InvariantCulture);
                                // One value means no vertical shift, so translate(5) becomes
                                // translate(5,0). Three or more values are rejected.
                                float y = 0;
                                if (strColl.Count == 2) y = Convert.ToSingle(strColl[1], CultureInfo.InvariantCulture);
                                else if (strColl.Count > 2) return SVGResult.BadSVG;
                                transform.setTranslate(x, y);
                            }
                            break;
                        case SVGTransformType.SVG_TRANSFORM_SCALE:
                            {
                                float x = Convert.ToSingle(strColl[0], CultureInfo.InvariantCulture);
                                float y = 0;
                                if (strColl.Count == 2)
                                {
                                    y = Convert.ToSingle(strColl[1], CultureInfo.InvariantCulture);
                                }
                                else
                                {
                                    // A single value scales uniformly, so scale(2) becomes
                                    // scale(2,2).
                                    y = x;
                                }
                                if (strColl.Count > 2) return SVGResult.BadSVG;
                                transform.setScale(x, y);
                            }
                            break;
                        case SVGTransformType.SVG_TRANSFORM_ROTATE:
                            {
                                float angle = Convert.ToSingle(strColl[0], CultureInfo.InvariantCulture);
                                // The centre defaults to the origin. With two values only cx is
                                // set and cy stays 0, and more than three values are rejected.
                                float cx = 0; float cy = 0;
                                if (strColl.Count > 1)
                                {
                                    cx = Convert.ToSingle(strColl[1], CultureInfo.InvariantCulture);
                                }

                                if (strColl.Count == 3)
                                {
                                    cy = Convert.ToSingle(strColl[2], CultureInfo.InvariantCulture);
                                }
                                if (strColl.Count > 3) return SVGResult.BadSVG;
                                transform.setRotate(angle, cx, cy);
                            }
                            break;
                        case SVGTransformType.SVG_TRANSFORM_SKEWX:
                            if (strColl.Count > 6)
                                return SVGResult.BadSVG;
                            transform.setSkewX(Convert.ToSingle(strColl[0], CultureInfo.InvariantCulture));
                            break;
                        case SVGTransformType.SVG_TRANSFORM_SKEWY:
                            if (strColl.Count > 6)
                                return SVGResult.BadSVG;
                            transform.setSkewY(Convert.ToSingle(strColl[0], CultureInfo.InvariantCulture));
                            break;
                        default:
                            enResult = SVGResult.BadSVG;
                            break;
                    }
                }
                catch (Exception ex)
                {
                    LastException = ex;
                    return SVGResult.Exception;
                }
                // Each piece that got past the checks above is appended in source order, which
                // SetMatrix and ApplyTransforms rely on for the composition order.
                transformList.appendItem(transform);
            }
            return SVGResult.OK;
        }
        #endregion
        internal override void Reset()
        {
            base.Reset();
            // The count is taken from baseVal before animVal is cleared. Each baseVal item is
            // wrapped in a new CSVGTransform, so animVal holds its own objects and later attribute
            // changes can clear it without touching baseVal.
            ulong iCount = this._transform.baseVal.numberOfItems;
            _transform.animVal.clear();
            for (ulong i = 0; i < iCount; i++)
            {
                CSVGTransform transform = new CSVGTransform(
                    this._transform.baseVal.getItem(i));
                _transform.animVal.appendItem(transform);
            }
            SetMatrix();
        }
        internal void SetMatrix()
        {
            // Restarts from identity and prepends each animVal item. For [translate(10,0),
            // scale(2)], the point (1,1) is scaled to (2,2) and then shifted to (12,2).
            _matrix.Reset();
            for (ulong i = 0; i < _transform.animVal.numberOfItems; i++)
            {
                ISvgTransform transform = _transform.animVal.getItem(i);
                _matrix.Multiply(new Matrix(transform.matrix.a,
                    transform.matrix.b, transform.matrix.c,
                    transform.matrix.d, transform.matrix.e, transform.matrix.f));
            }
        }
        /// <summary>
        /// Maps a point from the transformed space back into the element's own coordinates using
        /// the inverse of the cached matrix; with the example in SetMatrix, (12,2) returns (1,1).
        /// An empty animVal returns the point unchanged.
        /// </summary>
        internal PointF TransformPoint(PointF pt)
        {
            if (_transform.animVal.numberOfItems == 0)
                return pt;
            PointF[] pts = new PointF[] { pt };
            // Inverting a clone leaves _matrix itself unchanged for later calls.
            Matrix mat = _matrix.Clone();
            mat.Invert();
            mat.TransformPoints(pts);
            return pts[0];
        }
        #endregion
        #region ISvgTransformable Members

        public ISvgAnimatedTransformList transform
        {
            get { return _transform; }
        }
        #endregion
    }
}
