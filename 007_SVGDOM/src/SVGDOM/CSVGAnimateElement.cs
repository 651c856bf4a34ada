/*
 * Runs one SVG animate element over time. Reset reads the from, to, values, dur and keyTimes
 * attributes into typed fields: a scalar, three RGB channels, point arrays, or a list of float,
 * Color, PointF or path-segment entries. Each UpdateTarget call turns the clock into an iteration
 * number and a fraction of the duration. It then interpolates, either inline for from/to or
 * through SetNewValueFromValueList for a values list, and hands the result to SetNewValueOnTarget,
 * which writes it to the target element. The shared _newValue, the accumulators and the iteration
 * counters carry state between calls, and Reset fills the fields that UpdateTarget reads.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Collections.Specialized;

namespace SVGDOM
{
    /// <summary>
    /// The flags _isAnimateColor and _isAnimatePointF pick which set of fields is live. When
    /// neither is set, the scalar _fromValue and _toValue fields drive a from/to animation.
    /// </summary>
    class CSVGAnimateElement: CSVGAnimationElement, ISvgAnimateElement
    {
        /// <summary>
        /// Holds the starting value as one float, or as three colour channels in the 0 to 255 range
        /// copied from a parsed Color.
        /// </summary>
        protected float _fromValue, _fromValueB, _fromValueG, _fromValueR;
        /// <summary>
        /// Holds the point pairs parsed from the from attribute for a PointF[] target. They are
        /// matched by index with _toValues.
        /// </summary>
        protected PointF[] _fromValues;
        /// <summary>
        /// Set in Reset when the target type is Color. Nothing in this class sets it back to false,
        /// so once set it holds for later Reset calls.
        /// </summary>
        bool _isAnimateColor = false;
        /// <summary>
        /// Set in Reset when the target type is PointF[]. Like the colour flag, nothing here clears
        /// it.
        /// </summary>
        private bool _isAnimatePointF = false;
        /// <summary>
        /// Counts the whole durations elapsed since begin. UpdateTarget recomputes it on every call
        /// from the current time.
        /// </summary>
        protected int _iterationCount;
        /// <summary>
        /// Records the iteration at which the accumulators last grew, so they grow at most once per
        /// iteration even though UpdateTarget runs many times within one.
        /// </summary>
        protected int _lastIterationCount;
        /// <summary>
        /// Running totals that gain _toValue, or each to channel, once per finished iteration when
        /// accumulate is on. They are added to every later result.
        /// </summary>
        protected float _newValueAccumulator, _newValueAccumulatorB, _newValueAccumulatorG, _newValueAccumulatorR;
        /// <summary>
        /// Colour results for a from/to colour animation, kept as floats. They are clamped and
        /// formatted as hex only when written to the target.
        /// </summary>
        protected float _newValueB, _newValueG, _newValueR;
        /// <summary>
        /// Added to the result only in additive mode. Reset fills the scalar one from the target
        /// attribute.
        /// </summary>
        protected float _targetBaseValue, _targetBaseValueB, _targetBaseValueG, _targetBaseValueR;
        /// <summary>
        /// Holds the end value as one float, or as three colour channels in the 0 to 255 range.
        /// </summary>
        protected float _toValue, _toValueB, _toValueG, _toValueR;
        /// <summary>
        /// Holds the point pairs parsed from the to attribute. UpdateTarget reads them at the same
        /// indices as _fromValues.
        /// </summary>
        protected PointF[] _toValues;
        /// <summary>
        /// Holds the parsed values list. Entries are boxed floats for float and PointF[] targets,
        /// Color for colour, PointF for point targets, and CSVGPathSegList for path targets.
        /// </summary>
        private Object[] _Values;

        /// <summary>
        /// Passes the qualified name and the owning XML document to the base element. The iteration
        /// counter starts at zero.
        /// </summary>
        internal CSVGAnimateElement(string prefix, string localName, string namespaceURI, System.Xml.XmlDocument doc)
            : base(prefix, localName, namespaceURI, doc)
        {
            _iterationCount = 0;
        }

        /// <summary>
        /// Interpolates between two path segment lists held in _Values at basePos and basePos + 1.
        /// The segments are paired by index, so the second list must have at least as many items as
        /// the first. A pair of segments whose types differ is dropped from the result, and the
        /// output can then be shorter than the input. Note that percentDone is the fraction within
        /// this one pair, not the progress through the whole animation.
        /// </summary>
        private void CalculatNewPathSegment(float percentDone, int basePos)
        {
            CSVGPathSegList valueFrom, valueTo;

            // Both casts assume Reset stored path lists, which it does only for a CSVGPathSeg
            // target type. basePos + 1 must also be a valid index into _Values.
            valueFrom = (CSVGPathSegList)_Values[basePos];
            valueTo = (CSVGPathSegList)_Values[basePos + 1];

            // Each call builds a new list with new segment objects, so the parsed lists in _Values
            // stay as they are from frame to frame.
            _newValue = new CSVGPathSegList();
            for (ulong i=0; i<valueFrom.numberOfItems; i++)
            {
                CSVGPathSeg segFrom, segTo;

                segFrom = (CSVGPathSeg)valueFrom.getItem(i);
                segTo = (CSVGPathSeg)valueTo.getItem(i);
                // The type of the from segment picks the case. The to segment is cast to the same
                // interface, and the cast yields null when its type differs.
                switch (segFrom.pathSegType)
                {
                    // An unknown segment adds nothing to the output.
                    case SVGPathSegType.PATHSEG_UNKNOWN:
                        break;
                    case SVGPathSegType.PATHSEG_CLOSEPATH:
                        {
                            // A close-path segment has no coordinates, so a fresh one is appended
                            // with no interpolation.
                            CSVGPathSegClosePath newSeg = new CSVGPathSegClosePath();
                            ((CSVGPathSegList)_newValue).appendItem(newSeg);
                        }
                        break;
                    case SVGPathSegType.PATHSEG_MOVETO_ABS:
                        {
                            CSVGPathSegMovetoAbs newSeg = new CSVGPathSegMovetoAbs();
                            ISvgPathSegMovetoAbs iSegFrom, iSegTo;

                            iSegFrom = segFrom as ISvgPathSegMovetoAbs;
                            iSegTo = segTo as ISvgPathSegMovetoAbs;
                            // This continue applies to the enclosing for loop, so it moves to the
                            // next index and leaves this pair out of the result.
                            if (iSegFrom == null || iSegTo == null)
                                continue;

                            // Each coordinate is from + (to - from) * percentDone. For example, x
                            // going from 10 to 30 at 0.25 gives 10 + 20 * 0.25 = 15.
                            newSeg.x = iSegFrom.x + ((iSegTo.x - iSegFrom.x) * percentDone);
                            newSeg.y = iSegFrom.y + ((iSegTo.y - iSegFrom.y) * percentDone);
                            ((CSVGPathSegList)_newValue).appendItem(newSeg);
                        }
                        break;
                    case SVGPathSegType.PATHSEG_MOVETO_REL:
                        {
                            CSVGPathSegMovetoRel newSeg = new CSVGPathSegMovetoRel();
                            ISvgPathSegMovetoRel iSegFrom, iSegTo;

                            iSegFrom = segFrom as ISvgPathSegMovetoRel;
                            iSegTo = segTo as ISvgPathSegMovetoRel;
                            if (iSegFrom == null || iSegTo == null)
                                continue;

                            // Relative segments interpolate their offsets from the previous point,
                            // not absolute positions, in the same way.
                            newSeg.x = iSegFrom.x + ((iSegTo.x - iSegFrom.x) * percentDone);
                            newSeg.y = iSegFrom.y + ((iSegTo.y - iSegFrom.y) * percentDone);
                            ((CSVGPathSegList)_newValue).appendItem(newSeg);
                        }
                        break;
                    case SVGPathSegType.PATHSEG_LINETO_ABS:
                        {
                            CSVGPathSegLinetoAbs newSeg = new CSVGPathSegLinetoAbs();
                            ISvgPathSegLinetoAbs iSegFrom, iSegTo;

                            iSegFrom = segFrom as ISvgPathSegLinetoAbs;
                            iSegTo = segTo as ISvgPathSegLinetoAbs;
                            if (iSegFrom == null || iSegTo == null)
                                continue;

                            newSeg.x = iSegFrom.x + ((iSegTo.x - iSegFrom.x) * percentDone);
                            newSeg.y = iSegFrom.y + ((iSegTo.y - iSegFrom.y) * percentDone);
                            ((CSVGPathSegList)_newValue).appendItem(newSeg);
                        }
                        break;
                    case SVGPathSegType.PATHSEG_LINETO_REL:
                        {
                            CSVGPathSegLinetoRel newSeg = new CSVGPathSegLinetoRel();
                            ISvgPathSegLinetoRel iSegFrom, iSegTo;

                            iSegFrom = segFrom as ISvgPathSegLinetoRel;
                            iSegTo = segTo as ISvgPathSegLinetoRel;
                            if (iSegFrom == null || iSegTo == null)
                                continue;

                            newSeg.x = iSegFrom.x + ((iSegTo.x - iSegFrom.x) * percentDone);
                            newSeg.y = iSegFrom.y + ((iSegTo.y - iSegFrom.y) * percentDone);
                            ((CSVGPathSegList)_newValue).appendItem(newSeg);
                        }
                        break;
                    case SVGPathSegType.PATHSEG_CURVETO_CUBIC_ABS:
                        {
                            CSVGPathSegCurvetoCubicAbs newSeg = new CSVGPathSegCurvetoCubicAbs();
                            ISvgPathSegCurvetoCubicAbs iSegFrom, iSegTo;

                            iSegFrom = segFrom as ISvgPathSegCurvetoCubicAbs;
                            iSegTo = segTo as ISvgPathSegCurvetoCubicAbs;
                            if (iSegFrom == null || iSegTo == null)
                                continue;

                            // A cubic segment interpolates its end point and both control points,
                            // (x1, y1) and (x2, y2).
                            newSeg.x = iSegFrom.x + ((iSegTo.x - iSegFrom.x) * percentDone);
                            newSeg.y = iSegFrom.y + ((iSegTo.y - iSegFrom.y) * percentDone);
                            newSeg.x1 = iSegFrom.x1 + ((iSegTo.x1 - iSegFrom.x1) * percentDone);
                            newSeg.y1 = iSegFrom.y1 + ((iSegTo.y1 - iSegFrom.y1) * percentDone);
                            newSeg.x2 = iSegFrom.x2 + ((iSegTo.x2 - iSegFrom.x2) * percentDone);
                            newSeg.y2 = iSegFrom.y2 + ((iSegTo.y2 - iSegFrom.y2) * percentDone);
                            ((CSVGPathSegList)_newValue).appendItem(newSeg);
                        }
                        break;
                    case SVGPathSegType.PATHSEG_CURVETO_CUBIC_REL:
                        {
                            CSVGPathSegCurvetoCubicRel newSeg = new CSVGPathSegCurvetoCubicRel();
                            ISvgPathSegCurvetoCubicRel iSegFrom, iSegTo;

                            iSegFrom = segFrom as ISvgPathSegCurvetoCubicRel;
                            iSegTo = segTo as ISvgPathSegCurvetoCubicRel;
                            if (iSegFrom == null || iSegTo == null)
                                continue;

                            newSeg.x = iSegFrom.x + ((iSegTo.x - iSegFrom.x) * percentDone);
                            newSeg.y = iSegFrom.y + ((iSegTo.y - iSegFrom.y) * percentDone);
                            newSeg.x1 = iSegFrom.x1 + ((iSegTo.x1 - iSegFrom.x1) * percentDone);
                            newSeg.y1 = iSegFrom.y1 + ((iSegTo.y1 - iSegFrom.y1) * percentDone);
                            newSeg.x2 = iSegFrom.x2 + ((iSegTo.x2 - iSegFrom.x2) * percentDone);
                            newSeg.y2 = iSegFrom.y2 + ((iSegTo.y2 - iSegFrom.y2) * percentDone);
                            ((CSVGPathSegList)_newValue).appendItem(newSeg);
                        }
                        break;
                    case SVGPathSegType.PATHSEG_CURVETO_QUADRATIC_ABS:
                        {
                            CSVGPathSegCurvetoQuadraticAbs newSeg = new CSVGPathSegCurvetoQuadraticAbs();
                            ISvgPathSegCurvetoQuadraticAbs iSegFrom, iSegTo;

                            iSegFrom = segFrom as ISvgPathSegCurvetoQuadraticAbs;
                            iSegTo = segTo as ISvgPathSegCurvetoQuadraticAbs;
                            if (iSegFrom == null || iSegTo == null)
                                continue;

                            // A quadratic segment has a single control point, (x1, y1), which is
                            // interpolated with the end point.
                            newSeg.x = iSegFrom.x + ((iSegTo.x - iSegFrom.x) * percentDone);
                            newSeg.y = iSegFrom.y + ((iSegTo.y - iSegFrom.y) * percentDone);
                            newSeg.x1 = iSegFrom.x1 + ((iSegTo.x1 - iSegFrom.x1) * percentDone);
                            newSeg.y1 = iSegFrom.y1 + ((iSegTo.y1 - iSegFrom.y1) * percentDone);
                            ((CSVGPathSegList)_newValue).appendItem(newSeg);
                        }
                        break;
                    case SVGPathSegType.PATHSEG_CURVETO_QUADRATIC_REL:
                        {
                            CSVGPathSegCurvetoQuadraticRel newSeg = new CSVGPathSegCurvetoQuadraticRel();
                            ISvgPathSegCurvetoQuadraticRel iSegFrom, iSegTo;

                            iSegFrom = segFrom as ISvgPathSegCurvetoQuadraticRel;
                            iSegTo = segTo as ISvgPathSegCurvetoQuadraticRel;
                            if (iSegFrom == null || iSegTo == null)
                                continue;

                            newSeg.x = iSegFrom.x + ((iSegTo.x - iSegFrom.x) * percentDone);
                            newSeg.y = iSegFrom.y + ((iSegTo.y - iSegFrom.y) * percentDone);
                            newSeg.x1 = iSegFrom.x1 + ((iSegTo.x1 - iSegFrom.x1) * percentDone);
                            newSeg.y1 = iSegFrom.y1 + ((iSegTo.y1 - iSegFrom.y1) * percentDone);
                            ((CSVGPathSegList)_newValue).appendItem(newSeg);
                        }
                        break;
                    case SVGPathSegType.PATHSEG_ARC_ABS:
                        {
                            CSVGPathSegArcAbs newSeg = new CSVGPathSegArcAbs();
                            ISvgPathSegArcAbs iSegFrom, iSegTo;

                            iSegFrom = segFrom as ISvgPathSegArcAbs;
                            iSegTo = segTo as ISvgPathSegArcAbs;
                            if (iSegFrom == null || iSegTo == null)
                                continue;

                            // An arc interpolates its end point, both radii and the rotation
                            // angle. The large-arc and sweep flags are not set here.
                            newSeg.x = iSegFrom.x + ((iSegTo.x - iSegFrom.x) * percentDone);
                            newSeg.y = iSegFrom.y + ((iSegTo.y - iSegFrom.y) * percentDone);
                            newSeg.r1 = iSegFrom.r1 + ((iSegTo.r1 - iSegFrom.r1) * percentDone);
                            newSeg.r2 = iSegFrom.r2 + ((iSegTo.r2 - iSegFrom.r2) * percentDone);
                            newSeg.angle = iSegFrom.angle + ((iSegTo.angle - iSegFrom.angle) * percentDone);
                            ((CSVGPathSegList)_newValue).appendItem(newSeg);
                        }
                        break;
                    case SVGPathSegType.PATHSEG_ARC_REL:
                        {
                            CSVGPathSegArcRel newSeg = new CSVGPathSegArcRel();
                            ISvgPathSegArcRel iSegFrom, iSegTo;

                            iSegFrom = segFrom as ISvgPathSegArcRel;
                            iSegTo = segTo as ISvgPathSegArcRel;
                            if (iSegFrom == null || iSegTo == null)
                                continue;

                            newSeg.x = iSegFrom.x + ((iSegTo.x - iSegFrom.x) * percentDone);
                            newSeg.y = iSegFrom.y + ((iSegTo.y - iSegFrom.y) * percentDone);
                            newSeg.r1 = iSegFrom.r1 + ((iSegTo.r1 - iSegFrom.r1) * percentDone);
                            newSeg.r2 = iSegFrom.r2 + ((iSegTo.r2 - iSegFrom.r2) * percentDone);
                            newSeg.angle = iSegFrom.angle + ((iSegTo.angle - iSegFrom.angle) * percentDone);
                            ((CSVGPathSegList)_newValue).appendItem(newSeg);
                        }
                        break;
                    case SVGPathSegType.PATHSEG_LINETO_HORIZONTAL_ABS:
                        {
                            CSVGPathSegLinetoHorizontalAbs newSeg = new CSVGPathSegLinetoHorizontalAbs();
                            ISvgPathSegLinetoHorizontalAbs iSegFrom, iSegTo;

                            iSegFrom = segFrom as ISvgPathSegLinetoHorizontalAbs;
                            iSegTo = segTo as ISvgPathSegLinetoHorizontalAbs;
                            if (iSegFrom == null || iSegTo == null)
                                continue;

                            // A horizontal line only has an x value to interpolate.
                            newSeg.x = iSegFrom.x + ((iSegTo.x - iSegFrom.x) * percentDone);
                            ((CSVGPathSegList)_newValue).appendItem(newSeg);
                        }
                        break;
                    case SVGPathSegType.PATHSEG_LINETO_HORIZONTAL_REL:
                        {
                            CSVGPathSegLinetoHorizontalRel newSeg = new CSVGPathSegLinetoHorizontalRel();
                            ISvgPathSegLinetoHorizontalRel iSegFrom, iSegTo;

                            iSegFrom = segFrom as ISvgPathSegLinetoHorizontalRel;
                            iSegTo = segTo as ISvgPathSegLinetoHorizontalRel;
                            if (iSegFrom == null || iSegTo == null)
                                continue;

                            newSeg.x = iSegFrom.x + ((iSegTo.x - iSegFrom.x) * percentDone);
                            ((CSVGPathSegList)_newValue).appendItem(newSeg);
                        }
                        break;
                    case SVGPathSegType.PATHSEG_LINETO_VERTICAL_ABS:
                        {
                            CSVGPathSegLinetoVerticalAbs newSeg = new CSVGPathSegLinetoVerticalAbs();
                            ISvgPathSegLinetoVerticalAbs iSegFrom, iSegTo;

                            iSegFrom = segFrom as ISvgPathSegLinetoVerticalAbs;
                            iSegTo = segTo as ISvgPathSegLinetoVerticalAbs;
                            if (iSegFrom == null || iSegTo == null)
                                continue;

                            // A vertical line only has a y value to interpolate.
                            newSeg.y = iSegFrom.y + ((iSegTo.y - iSegFrom.y) * percentDone);
                            ((CSVGPathSegList)_newValue).appendItem(newSeg);
                        }
                        break;
                    case SVGPathSegType.PATHSEG_LINETO_VERTICAL_REL:
                        {
                            CSVGPathSegLinetoVerticalRel newSeg = new CSVGPathSegLinetoVerticalRel();
                            ISvgPathSegLinetoVerticalRel iSegFrom, iSegTo;

                            iSegFrom = segFrom as ISvgPathSegLinetoVerticalRel;
                            iSegTo = segTo as ISvgPathSegLinetoVerticalRel;
                            if (iSegFrom == null || iSegTo == null)
                                continue;

                            newSeg.y = iSegFrom.y + ((iSegTo.y - iSegFrom.y) * percentDone);
                            ((CSVGPathSegList)_newValue).appendItem(newSeg);
                        }
                        break;
                    case SVGPathSegType.PATHSEG_CURVETO_CUBIC_SMOOTH_ABS:
                        {
                            CSVGPathSegCurvetoCubicSmoothAbs newSeg = new CSVGPathSegCurvetoCubicSmoothAbs();
                            ISvgPathSegCurvetoCubicSmoothAbs iSegFrom, iSegTo;

                            iSegFrom = segFrom as ISvgPathSegCurvetoCubicSmoothAbs;
                            iSegTo = segTo as ISvgPathSegCurvetoCubicSmoothAbs;
                            if (iSegFrom == null || iSegTo == null)
                                continue;

                            // A smooth cubic segment stores only its second control point and end
                            // point, so those four values are interpolated.
                            newSeg.x = iSegFrom.x + ((iSegTo.x - iSegFrom.x) * percentDone);
                            newSeg.y = iSegFrom.y + ((iSegTo.y - iSegFrom.y) * percentDone);
                            newSeg.x2 = iSegFrom.x2 + ((iSegTo.x2 - iSegFrom.x2) * percentDone);
                            newSeg.y2 = iSegFrom.y2 + ((iSegTo.y2 - iSegFrom.y2) * percentDone);
                            ((CSVGPathSegList)_newValue).appendItem(newSeg);
                        }
                        break;
                    case SVGPathSegType.PATHSEG_CURVETO_CUBIC_SMOOTH_REL:
                        {
                            CSVGPathSegCurvetoCubicSmoothRel newSeg = new CSVGPathSegCurvetoCubicSmoothRel();
                            ISvgPathSegCurvetoCubicSmoothRel iSegFrom, iSegTo;

                            iSegFrom = segFrom as ISvgPathSegCurvetoCubicSmoothRel;
                            iSegTo = segTo as ISvgPathSegCurvetoCubicSmoothRel;
                            if (iSegFrom == null || iSegTo == null)
                                continue;

                            newSeg.x = iSegFrom.x + ((iSegTo.x - iSegFrom.x) * percentDone);
                            newSeg.y = iSegFrom.y + ((iSegTo.y - iSegFrom.y) * percentDone);
                            newSeg.x2 = iSegFrom.x2 + ((iSegTo.x2 - iSegFrom.x2) * percentDone);
                            newSeg.y2 = iSegFrom.y2 + ((iSegTo.y2 - iSegFrom.y2) * percentDone);
                            ((CSVGPathSegList)_newValue).appendItem(newSeg);
                        }
                        break;
                    case SVGPathSegType.PATHSEG_CURVETO_QUADRATIC_SMOOTH_ABS:
                        {
                            CSVGPathSegCurvetoQuadraticSmoothAbs newSeg = new CSVGPathSegCurvetoQuadraticSmoothAbs();
                            ISvgPathSegCurvetoQuadraticSmoothAbs iSegFrom, iSegTo;

                            iSegFrom = segFrom as ISvgPathSegCurvetoQuadraticSmoothAbs;
                            iSegTo = segTo as ISvgPathSegCurvetoQuadraticSmoothAbs;
                            if (iSegFrom == null || iSegTo == null)
                                continue;

                            // A smooth quadratic segment stores only its end point.
                            newSeg.x = iSegFrom.x + ((iSegTo.x - iSegFrom.x) * percentDone);
                            newSeg.y = iSegFrom.y + ((iSegTo.y - iSegFrom.y) * percentDone);
                            ((CSVGPathSegList)_newValue).appendItem(newSeg);
                        }
                        break;
                    case SVGPathSegType.PATHSEG_CURVETO_QUADRATIC_SMOOTH_REL:
                        {
                            CSVGPathSegCurvetoQuadraticSmoothRel newSeg = new CSVGPathSegCurvetoQuadraticSmoothRel();
                            ISvgPathSegCurvetoQuadraticSmoothRel iSegFrom, iSegTo;

                            iSegFrom = segFrom as ISvgPathSegCurvetoQuadraticSmoothRel;
                            iSegTo = segTo as ISvgPathSegCurvetoQuadraticSmoothRel;
                            if (iSegFrom == null || iSegTo == null)
                                continue;

                            newSeg.x = iSegFrom.x + ((iSegTo.x - iSegFrom.x) * percentDone);
                            newSeg.y = iSegFrom.y + ((iSegTo.y - iSegFrom.y) * percentDone);
                            ((CSVGPathSegList)_newValue).appendItem(newSeg);
                        }
                        break;
                }
            }
        }


        /// <summary>
        /// Forwards both the getter and the setter to this element's own IsEmpty, so the interface
        /// and the class share one value.
        /// </summary>
        bool DOM.IXmlElement.IsEmpty
        {
            get { return IsEmpty; } set { IsEmpty = value; }
        }

        /// <summary>
        /// Runs when an attribute changes. The base class handles the attribute first, then this
        /// override updates the timing and scalar from/to fields. It always returns true.
        /// </summary>
        internal override bool LoadValueOnNodeChange(string attributeName, string attributeValue)
        {
            base.LoadValueOnNodeChange(attributeName, attributeValue);
            switch (attributeName)
            {
                case "begin":
                    // The parsed time is multiplied by 1000, so a result of 1.5 becomes 1500. This
                    // matches UpdateTarget, which also scales getCurrentTime by 1000.
                    this._beginValue = CSVGParse.ExtractTimeValues(attributeValue) * 1000;
                    break;
                case "dur":
                    this._durationValue = CSVGParse.ExtractTimeValues(attributeValue) * 1000;
                    break;

                case "from":
                    // The value is read from from.animVal, and attributeValue only decides whether
                    // it is empty. Colour and point animations are skipped because their text is
                    // not a single number. Non-numeric text makes Convert.ToSingle throw a
                    // FormatException.
                    if ((attributeValue.Length > 0) && (_isAnimateColor == false) && (_isAnimatePointF == false))
                        this._fromValue = Convert.ToSingle(from.animVal, System.Globalization.CultureInfo.InvariantCulture);
                    break;
                case "to":
                    // Same rule as for from. The number is read from to.animVal, and colour and
                    // point animations are left alone.
                    if ((attributeValue.Length > 0) && (_isAnimateColor == false) && (_isAnimatePointF == false))
                        this._toValue = Convert.ToSingle(to.animVal, System.Globalization.CultureInfo.InvariantCulture);
                    break;
            }
            return true;
        }
        /// <summary>
        /// Rebuilds all parsed state from the attributes, in this order: type flags, from/to
        /// values, duration, base value, motion type, values list, then key times. The values-list
        /// block runs after the from/to checks, so its motion type wins.
        /// </summary>
        internal override void Reset()
        {
            base.Reset();

            // With no target type set, the scalar float path is used.
            if (_targetAttributeType == null)
                _targetAttributeType = typeof(float);
            
            if (_targetAttributeType == typeof(Color))
                _isAnimateColor = true;

            if (_targetAttributeType == typeof(PointF[]))
                _isAnimatePointF = true;

            // Three cases: a scalar from value, point arrays, or colour channels. The colour
            // branch is reached with a non-empty from only when the colour flag is already set.
            if ((from.animVal.Length > 0) && (_isAnimateColor == false) && (_isAnimatePointF==false))
                _fromValue = Convert.ToSingle(from.animVal, System.Globalization.CultureInfo.InvariantCulture);
            else if (_isAnimatePointF == true)
            {
                // The from/to checks further down replace this with the from/to motion type
                // whenever either attribute is non-empty.
                _motionType = animateMotionType.ANIMATE_MOTION_VALUES;
                StringCollection motionpoints = CSVGParse.StringListFromString(from.animVal);
                // Integer division pairs the numbers up, and an odd count drops the last one. For
                // "1 2 3 4 5", the array holds 2 points, and the loop reads (1,2) and (3,4) and
                // then stops because counter reaches 4.
                this._fromValues = new PointF[(int)motionpoints.Count / 2];
                int counter2 = 0;
                // counter advances twice per pass, once in the body and once in the for clause, so
                // each pass consumes one x,y pair.
                for (int counter = 0; counter < motionpoints.Count - 1; counter++)
                {
                    this._fromValues[counter2].X = Convert.ToSingle(motionpoints[counter], System.Globalization.CultureInfo.InvariantCulture);
                    this._fromValues[counter2].Y = Convert.ToSingle(motionpoints[counter + 1], System.Globalization.CultureInfo.InvariantCulture);
                    counter++;
                    counter2++;
                }
                // The to points are parsed the same way. UpdateTarget iterates over _fromValues,
                // so the to list needs at least as many points.
                motionpoints = CSVGParse.StringListFromString(to.animVal);
                this._toValues = new PointF[(int)motionpoints.Count / 2];
                counter2 = 0;
                for (int counter = 0; counter < motionpoints.Count - 1; counter++)
                {
                    this._toValues[counter2].X = Convert.ToSingle(motionpoints[counter], System.Globalization.CultureInfo.InvariantCulture);
                    this._toValues[counter2].Y = Convert.ToSingle(motionpoints[counter + 1], System.Globalization.CultureInfo.InvariantCulture);
                    counter++;
                    counter2++;
                }
            }
            else if (from.animVal.Length > 0)
            {
                _isAnimateColor = true;
                // Only the red, green and blue bytes are kept, stored as floats so the per-frame
                // arithmetic can produce fractions.
                Color c = MiscGraphics.ColorFromString(from.animVal, 1.0f);
                this._fromValueR = c.R;
                this._fromValueG = c.G;
                this._fromValueB = c.B;
            }

            // Point animations already filled _toValues, so the scalar and colour parsing of to is
            // skipped for them.
            if (_isAnimatePointF == false)
            {
                if ((to.animVal.Length > 0) && (_isAnimateColor == false))
                    this._toValue = Convert.ToSingle(to.animVal, System.Globalization.CultureInfo.InvariantCulture);
                else if (to.animVal.Length > 0)
                {
                    // The to colour is split into channels the same way as the from colour.
                    Color c = MiscGraphics.ColorFromString(to.animVal,1.0f);
                    this._toValueR = c.R;
                    this._toValueG = c.G;
                    this._toValueB = c.B;
                }
            }

            // The duration is recomputed here in milliseconds from dur, replacing any value
            // LoadValueOnNodeChange stored.
            _durationValue = CSVGParse.ExtractTimeValues(this.dur.animVal) * 1000;

            // The base value is the target attribute read as a length. It is read when the values
            // list is missing or empty, and it falls back to 0 if parsing fails. With no values list
            // and no from value, from already holds the target's value, so the base is not read.
            _targetBaseValue = 0;
            if ((_values != null) || (from.baseVal.Length > 0))
                if ((_values == null) || (_values.baseVal == null) || (_values.baseVal.Length == 0))
                    try
                    {
                        ISvgLength iL = (ISvgLength)OwnerSVGElement.createSVGLength();
                        iL.valueAsString = _targetElement.GetAttribute(this.attributeName.animVal);
                        _targetBaseValue = iL.value;
                    }
                    catch (Exception)
                    {
                        _targetBaseValue = 0;
                    }
            // A non-empty from or to selects from/to interpolation in UpdateTarget.
            if (from.animVal.Length > 0)
                _motionType = animateMotionType.ANIMATE_MOTION_FROM_TO;
            if (to.animVal.Length > 0)
                _motionType = animateMotionType.ANIMATE_MOTION_FROM_TO;
            if ((_values != null) && (_values.baseVal.Length > 0))
            {
                // A non-empty values list switches to list interpolation, overriding the from/to
                // choice made just above.
                _motionType = animateMotionType.ANIMATE_MOTION_VALUES;
                StringCollection vals = CSVGParse.StringListFromString(_values.baseVal);
                _Values = new Object[vals.Count];
                // For float and PointF[] targets, each entry is parsed as an SVG length, and its
                // value is stored as a boxed float. One length object is reused, which is possible
                // because each value is copied out as a float before the next entry is parsed.
                if ((_targetAttributeType == typeof(float)) || _targetAttributeType==typeof(PointF[]))
                {
                    CSVGLength l;
                    l = OwnerSVGElement.createSVGLength() as CSVGLength;
                    for (int counter = 0; counter < vals.Count; counter++)
                    {
                        l.valueAsString = vals[counter];
                        _Values[counter] = l.value;
                    }
                }
                else if (_targetAttributeType == typeof(Color))
                    for (int counter = 0; counter < vals.Count; counter++)
                        _Values[counter] = MiscGraphics.ColorFromString(vals[counter],1.0f);
                else if (_targetAttributeType == typeof(PointF))
                {
                    // The numbers are paired into points, so "10 20 30 40" gives two entries,
                    // (10,20) and (30,40). The array is resized to half the token count.
                    _Values = new Object[vals.Count / 2];
                    int vcount2 = 0;
                    for (int vcount = 0; vcount < vals.Count; vcount++)
                    {
                        _Values[vcount2] = new PointF(Convert.ToSingle(vals[vcount], System.Globalization.CultureInfo.InvariantCulture),Convert.ToSingle(vals[vcount+1], System.Globalization.CultureInfo.InvariantCulture));
                        vcount++;
                        vcount2++;
                    }
                }
                else if (_targetAttributeType == typeof(CSVGPathSeg))
                {
                    // Path data is split only on ';', so the spaces and commas inside each path
                    // string stay within one entry.
                    string[] pathsegs = _values.baseVal.Split(';');
                    _Values = new Object[pathsegs.Length];
                    for (int counter = 0; counter < pathsegs.Length; counter++)
                    {
                        CSVGPathSegList p = new CSVGPathSegList();
                        // Each path string is parsed into its own segment list. These lists are
                        // the pairs CalculatNewPathSegment interpolates between.
                        CSVGPathElement.ParseCommands(pathsegs[counter], p);
                        _Values[counter] = p;
                    }
                }
            }

            // Reads one key time per value. The keyTimes list must contain at least as many
            // entries as _Values, and it is only read when _Values has been built above.
            if ((HasAttribute("keyTimes") == true) && (_Values != null))
            {
                System.Xml.XmlAttribute keyTimes = this.GetAttributeNode("keyTimes", Prefix);
                // A new list replaces any earlier one on each Reset. The parsed times are compared
                // with percentDone, so they lie on the same 0 to 1 scale.
                this._keyTimeList = new ArrayList();
                StringCollection keys = CSVGParse.StringListFromString(keyTimes.Value);
                for (int counter = 0; counter < _Values.Length; counter++)
                    this._keyTimeList.Add(Convert.ToSingle(keys[counter], System.Globalization.CultureInfo.InvariantCulture));
            }

        }

        /// <summary>
        /// Maps percentDone in 0 to 1 onto the list. The interval start is floor((n-1) * p), and
        /// dd2 is the fraction within it. For n = 5 and p = 0.6, dd = 2.4, current = 2 and dd2 =
        /// 0.4, so a float result is v2 + (v3 - v2) * 0.4.
        /// </summary>
        private void SetNewValueFromValueList(float percentDone, object[] values)
        {
            // Snapping near the end to the last entry keeps current + 1 within the array. At p =
            // 1.0, current would equal n - 1 and current + 1 would run past the end.
            if (percentDone > .99f)
            {
                _newValue = values[values.Length - 1];
                return;
            }

            float dd = (values.Length-1) * percentDone;
            float dd2 = dd % 1;
            int current = Convert.ToInt32(Math.Floor(dd));
            // For PointF the list already holds points, so the index is used as it is.
            if (_targetAttributeType == typeof(PointF))
                _newValue = values[current];
            else
                _newValue = values[current];

            // Linear and paced modes blend neighbouring entries. Discrete mode skips this block
            // and keeps values[current] for the whole interval.
            if (_calcMode == animateCalcMode.ANIMATE_MOTION_CALCMODE_LINEAR || _calcMode==animateCalcMode.ANIMATE_MOTION_CALCMODE_PACED)
            {
                // Paced mode uses the same even spacing as linear mode here, and only float
                // entries are blended.
                if (_calcMode == animateCalcMode.ANIMATE_MOTION_CALCMODE_PACED)
                {
                    if (_targetAttributeType == typeof(float))
                    {
                        float val = (float)_newValue + ((float)values[current + 1] - (float)values[current]) * dd2;
                        _newValue = val;
                    }
                }
                else if (_keyTimeList == null)
                {
                    if (_targetAttributeType == typeof(float))
                    {
                        float val = (float)_newValue + ((float)values[current + 1] - (float)values[current]) * dd2;
                        _newValue = val;
                    }
                    else if (_targetAttributeType == typeof(Color))
                    {
                        // Each channel is the start channel plus the channel difference times dd2,
                        // truncated by the int cast. For red going from 0 to 255 at dd2 = 0.5,
                        // 127.5 becomes 127. The three-argument Color.FromArgb gives an alpha of
                        // 255.
                        Color cfinal = (Color)_newValue;
                        float f1, f2, f3;
                        Color c2 = (Color)values[current + 1];
                        Color c1 = (Color)values[current];
                        f1 = cfinal.R + ((c2.R - c1.R) * dd2);
                        cfinal = (Color)_newValue;
                        c2 = (Color)values[current + 1];
                        c1 = (Color)values[current];
                        f2 = cfinal.G + ((c2.G - c1.G) * dd2);
                        cfinal = (Color)_newValue;
                        c2 = (Color)values[current + 1];
                        c1 = (Color)values[current];
                        f3 = cfinal.B + ((c2.B - c1.B) * dd2);
                        _newValue = Color.FromArgb((int)f1, (int)f2, (int)f3);
                    }
                    else if (_targetAttributeType == typeof(PointF))
                    {
                        // Point entries are blended on x and y separately with the same fraction.
                        if (_newValue != null)
                        {
                            PointF p, p1, p2;
                            float pfx, pfy;
                            p = (PointF)_newValue;
                            p1 = (PointF)values[current + 1];
                            p2 = (PointF)values[current];
                            pfx = p.X + ((p1.X - p2.X) * dd2);
                            p = (PointF)_newValue;
                            p1 = (PointF)values[current + 1];
                            p2 = (PointF)values[current];
                            pfy = p.Y + ((p1.Y - p2.Y) * dd2);
                            _newValue = new PointF(pfx, pfy);
                        }
                    }
                    else if (_targetAttributeType == typeof(CSVGPathSeg))
                    {
                        // Path lists are blended by CalculatNewPathSegment, using the local
                        // fraction dd2 and the interval start index.
                        CalculatNewPathSegment(dd2, current);
                    }
                }
                else
                {
                    // Finds the first key time above percentDone and steps back one to get the
                    // interval start. For key times 0;0.25;1 and p = 0.5, the search stops at
                    // index 2 and steps back to 1. That gives t1 = 0.25, t2 = 1 and ct = 0.25 /
                    // 0.75 ≈ 0.333.
                    int current2 = 0;
                    for (current2 = 0; current2 < this._keyTimeList.Count; current2++)
                    {
                        if (percentDone < (float)this._keyTimeList[current2])
                        {
                           current2--;
                           break;
                        }
                    }
                    float t1 = (float)(this._keyTimeList[current2]);
                    float t2 = (float)(this._keyTimeList[current2+1]);
                    float ct = (percentDone - t1) / (t2 - t1);
                    // With key times, only float entries are blended. Other types take the entry
                    // at the start of the interval.
                    _newValue = values[current2];
                    if (_targetAttributeType == typeof(float))
                    {
                        
                        float val = (float)_newValue + (ct) * ((float)values[current2+1] - (float)values[current2]);
                        _newValue = val;
                    }
                }
            }

            // Each spline entry is an array of sample points whose X and Y run from 0 to 100. The
            // spline index is floor(count * p), and pc2 is the fraction within that spline.
            if (_calcMode == animateCalcMode.ANIMATE_MOTION_CALCMODE_SPLINE)
            {
                float pc = this._splineList.Count * percentDone;
                float pc2 = pc % 1;
                int splineIndex = Convert.ToInt32(Math.Floor(pc));

                PointF[] p = (PointF[])this._splineList[splineIndex];
                float t1, t2, m1, t;
                int current2 = 0;

                // Finds the first sample whose X passes pc2 * 100, then interpolates Y linearly
                // back to the previous sample. For samples (0,0), (50,40) and (100,100) with pc2 =
                // 0.75, this gives t1 = 25, t2 = 0.5, m1 = 30 and t = 0.7.
                for (current2 = 0; current2 < p.Length; current2++)
                    if (p[current2].X > pc2 * 100)
                        break;

                t1 = p[current2].X - (pc2 * 100);
                t2 = t1 / (p[current2].X - p[current2 - 1].X);
                m1 = (p[current2].Y - p[current2 - 1].Y) * t2;
                t = (p[current2].Y - m1) / 100;
                

                if (_targetAttributeType == typeof(float))
                {

                    // The eased fraction t blends between values[current] and values[current + 1],
                    // the evenly spaced interval chosen at the top of this method.
                    float val = (float)_newValue + ((float)values[current + 1] - (float)values[current]) * t;
                    _newValue = val;
                }
            }
        }

        /// <summary>
        /// Writes _newValue to the target element. A path list replaces the target's animated
        /// segment list, a colour is formatted as a hex string, and any other value is passed as
        /// invariant-culture text to the target's LoadValueOnNodeChange.
        /// </summary>
        protected virtual void SetNewValueOnTarget()
        {
            if (_isAnimateColor == false)
            {
                ((CSVGDocument)this.OwnerDocument).dirtyElementList.Add(targetElement);
                if (this._targetAttributeType == typeof(CSVGPathSeg))
                {
                    ((CSVGPathElement)targetElement).animatedPathSegList.clear();
                    CSVGPathSegList l;
                    l = _newValue as CSVGPathSegList;
                    for (ulong count=0; count < l.numberOfItems; count++)
                        ((CSVGPathElement)targetElement).animatedPathSegList.appendItem(l.getItem(count));
                    ((CSVGPathElement)targetElement).CacheGraphicsPath(true);
                }
                else
                    ((CSVGElement)targetElement).LoadValueOnNodeChange(this.attributeName.animVal, Convert.ToString(_newValue, System.Globalization.CultureInfo.InvariantCulture));
            }
            else if (_isAnimatePointF == false)
            {
                string strColor;
                
                // A values list stores Color objects, while from/to colours are kept as float
                // channels and formatted as two-digit hex. Channels outside 0 to 255 are
                // clamped before formatting.
                if (this._motionType == animateMotionType.ANIMATE_MOTION_VALUES)
                    strColor = MiscGraphics.MakeColorRGB((Color)_newValue);
                else
                    strColor = "#" + ((Int64)Math.Max(0f, Math.Min(255f, _newValueR))).ToString("x2") + ((Int64)Math.Max(0f, Math.Min(255f, _newValueG))).ToString("x2") + ((Int64)Math.Max(0f, Math.Min(255f, _newValueB))).ToString("x2");
                ((CSVGElement)targetElement).LoadValueOnNodeChange(this.attributeName.animVal, strColor);
            }
        }
        /// <summary>
        /// Returns false when the animation has not started, the duration is zero, the repeat count
        /// is exceeded, or no value was produced. Before the begin time, it returns true without
        /// writing anything.
        /// </summary>
        public override bool UpdateTarget()
        {
            if (_animationStarted == false)
                return false;
            float tduration = this._durationValue;
            if (Single.IsNaN(_beginValue) == false)
                tduration += _beginValue;
            // Converts the clock to milliseconds so it matches _beginValue and _durationValue.
            float timeElapsed = this.getCurrentTime()*1000;

            // A NaN begin value means no begin time, so the animation runs from time zero.
            if (Single.IsNaN(this._beginValue) || (timeElapsed >= this._beginValue))
            {
                if (Single.IsNaN(_beginValue) == false)
                    timeElapsed -= _beginValue;

                // Returning here avoids dividing by a zero duration below.
                if (_durationValue == 0)
                    return false;

                // For begin 1000, duration 2000 and a clock at 6500 ms, elapsed time is 5500. That
                // gives iteration 2 and fraction 2.75 - 2 = 0.75.
                this._iterationCount = Convert.ToInt32(Math.Floor(timeElapsed / _durationValue));
                timeElapsed /= _durationValue;
                timeElapsed -= (float)Math.Floor(timeElapsed);
                float percentDone = timeElapsed;
                
                int repeatCounter=0;
                // A numeric repeat count is floored, so "2.5" becomes 2. An empty or "indefinite"
                // count leaves repeatCounter at 0 and skips every repeat check.
                if ((repeatCount.animVal != "indefinite") && (repeatCount.animVal.Length!=0))
                {
                    repeatCounter = (int)Math.Floor(Convert.ToDouble(repeatCount.animVal, System.Globalization.CultureInfo.InvariantCulture));
                    // Once the count is reached, an event-started animation with no begin time
                    // stops and clears its counters, so a later event can start it again.
                    if ((repeatCounter == _iterationCount) || (repeatCounter < _iterationCount))
                        if (this._startsOnEvent && Single.IsNaN(this._beginValue))
                        {
                            _animationStarted = false;
                            _iterationCount = 0;
                            this._lastIterationCount = 0;
                            return false;
                        }

                    // Past the count, nothing is written. At exactly the count, percentDone is
                    // forced to 1 so the last frame shows the end value. With repeatCount 2 and a
                    // 2000 ms duration, elapsed 4000 gives iteration 2 and a fraction of 1.
                    if (repeatCounter < _iterationCount)
                        return false;
                    else if (repeatCounter == _iterationCount)
                        percentDone = 1.0f;
                    
                }

               
                if (_isAnimateColor == false)
                {
                    if (this._motionType == animateMotionType.ANIMATE_MOTION_VALUES)
                        SetNewValueFromValueList(percentDone, this._Values);
                    else
                    {
                        // Math.Round rounds halves to even, so a fraction of 0.5 or less shows the
                        // from value, and anything above 0.5 shows the to value.
                        if (this._calcMode == animateCalcMode.ANIMATE_MOTION_CALCMODE_DISCRETE)
                            percentDone = (float)Math.Round(percentDone);
                        if (this._isAnimatePointF == false)
                        {
                            // The additive branch also adds the target base value. The accumulator
                            // carries over from earlier iterations.
                            if (_isAdditive)
                                _newValue = _targetBaseValue + _fromValue +
                                  _newValueAccumulator +
                                  ((_toValue - _fromValue) * percentDone);
                            else
                                _newValue = _newValueAccumulator +
                                  _fromValue +
                                  ((_toValue - _fromValue) * percentDone);

                        }
                        else if (_isAnimatePointF == true)
                        {
                            // The points are written as a space-separated "x y " string with a
                            // trailing space. The loop covers _fromValues, so _toValues must be at
                            // least as long.
                            string tempStr = "";
                            for (int counter = 0; counter < this._fromValues.Length; counter++)
                            {
                                tempStr = tempStr +
                                Convert.ToString(_fromValues[counter].X+((_toValues[counter].X-_fromValues[counter].X) * percentDone), System.Globalization.CultureInfo.InvariantCulture) +
                                   " " +
                                   Convert.ToString(_fromValues[counter].Y + ((_toValues[counter].Y - _fromValues[counter].Y) * percentDone), System.Globalization.CultureInfo.InvariantCulture) +
                                   " ";
                            }
                            _newValue = tempStr;
                        }
                    }
                }
                else if (this._motionType == animateMotionType.ANIMATE_MOTION_VALUES)
                    SetNewValueFromValueList(percentDone, this._Values);
                else
                {
                    // The channels are left as unclamped floats here. SetNewValueOnTarget clamps
                    // them to 0 to 255 when formatting.
                    if (_isAdditive)
                    {
                        _newValueR = _targetBaseValueR +
                                 _newValueAccumulatorR +
                                 _fromValueR +
                                 ((_toValueR - _fromValueR) * percentDone);

                        _newValueG = _targetBaseValueG +
                                     _newValueAccumulatorG +
                                     _fromValueG +
                                     ((_toValueG - _fromValueG) * percentDone);

                        _newValueB = _targetBaseValueB +
                                     _newValueAccumulatorB +
                                     _fromValueB +
                                     ((_toValueB - _fromValueB) * percentDone);
                    }
                    else
                    {
                        _newValueR = _newValueAccumulatorR +
                              _fromValueR +
                              ((_toValueR - _fromValueR) * percentDone);

                        _newValueG = _newValueAccumulatorG +
                                     _fromValueG +
                                     ((_toValueG - _fromValueG) * percentDone);

                        _newValueB = _newValueAccumulatorB +
                                     _fromValueB +
                                     ((_toValueB - _fromValueB) * percentDone);
                    }
                }

                // The value is written before the accumulators grow, so this frame uses the totals
                // from the previous iterations.
                this.SetNewValueOnTarget();

                // The accumulators grow once per new iteration, and only while iterations remain
                // under a finite count. With an indefinite count they never grow.
                if ((repeatCount.animVal != "indefinite") && 
                    (repeatCount.animVal.Length != 0) &&
                    (_lastIterationCount != _iterationCount) &&
                    (repeatCounter > _iterationCount))
                {
                    // Accumulation adds the full to value, not the difference between to and from.
                    if (_isAccumulate)
                        if (!_isAnimateColor)
                            _newValueAccumulator += _toValue;
                        else
                        {
                            _newValueAccumulatorR += _toValueR;
                            _newValueAccumulatorG += _toValueG;
                            _newValueAccumulatorB += _toValueB;
                        }
                    // Recording the iteration stops the accumulators from growing again until the
                    // next iteration begins.
                    this._lastIterationCount = _iterationCount;
                }

                // The last repeat has been reached, so this is where the animation ends.
                if ((repeatCount.animVal != "indefinite") &&
                    (repeatCount.animVal.Length != 0) &&
                    (repeatCounter == _iterationCount))
                {
                    this.endElement();
                }
                // The started flag is set while repeats remain under a positive finite count.
                if ((repeatCounter > 0) && (repeatCounter > _iterationCount))
                    this._animationStarted = true;
                
                // A null value means nothing was computed for this frame, which the caller sees as
                // false.
                if (_newValue == null)
                    return false;
            }
            else
                return true;
            return true;
        }
       
    }
}
