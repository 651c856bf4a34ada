/*
 * Turns an SVG path's "d" attribute into segment objects, then into a GDI+ GraphicsPath that is
 * filled, stroked and hit-tested. ParseCommands splits the string into segment objects in
 * _pathSegList. LoadValueOnNodeChange also copies them into _animatedPathSegList and sets
 * bNeedToCachePath. CacheGraphicsPath runs SetSVGPath over one of those lists to rebuild
 * _graphicspath, a hit-test clone and _bbox: Reset builds from the base list, and OnDraw builds
 * from the animated list when the flag is set. CacheGraphicsPath, OnDraw and PointInElement each
 * hold mutexPointInElem while they replace or read those paths and the bounds.
 */
using System;
using System.Collections.Specialized;

using System.Drawing;
using System.Drawing.Drawing2D;
using System.Globalization;

using SVGDOM.Internal;

namespace SVGDOM
{
	/// <summary>
	/// SVG path element built on CSVGVisibleShape; it keeps the parsed segments and the GDI+
	/// geometry derived from them, and exposes the drawing geometry through AssembledPath.
	/// </summary>
	class CSVGPathElement: SVGDOM.CSVGVisibleShape, ISvgPathElement, SVGDOM.Internal.ICachedPath
	{
		/// <summary>
		/// Path that OnDraw fills and strokes; CacheGraphicsPath disposes and replaces it, so a
		/// reference taken through AssembledPath is only good until the next rebuild.
		/// </summary>
		GraphicsPath _graphicspath;
		/// <summary>
		/// Created empty in the constructor and only exposed through animatedNormalizedPathSegList.
		/// </summary>
		ISvgPathSegList _animatedNormalizedPathSegList;
		/// <summary>
		/// Segments OnDraw builds from when bNeedToCachePath is set; LoadValueOnNodeChange and
		/// Reset refill it from _pathSegList item by item.
		/// </summary>
		ISvgPathSegList _animatedPathSegList;
		/// <summary>
		/// Clone of _graphicspath taken at each rebuild; PointInElement tests against it, and null
		/// means no path has been built yet.
		/// </summary>
		GraphicsPath _graphicsPathForHitTest = null;
		ISvgPathSegList _normalizedPathSegList;
		/// <summary>
		/// Stays null: the constructor sets it to null and nothing here assigns it, so pathLength
		/// returns null.
		/// </summary>
		ISvgAnimatedNumber _pathLength;
		/// <summary>
		/// Segments parsed from the "d" attribute; the base list that Reset builds the drawing path
		/// from.
		/// </summary>
		CSVGPathSegList _pathSegList;
		/// <summary>
		/// Set by LoadValueOnNodeChange when "d" changes; the next OnDraw rebuilds from the
		/// animated list and clears it.
		/// </summary>
		internal bool bNeedToCachePath = false;

		/// <summary>
		/// Guards _graphicspath, _graphicsPathForHitTest and _bbox. A Mutex is owned by the thread
		/// that waited on it, so each WaitOne must be matched by ReleaseMutex on the same thread on
		/// every return path.
		/// </summary>
		internal System.Threading.Mutex mutexPointInElem = null;

		/// <summary>
		/// Starts with empty segment lists and an empty GraphicsPath, so AssembledPath is not null
		/// even before any "d" is parsed.
		/// </summary>
		public CSVGPathElement(string prefix, string localName, string namespaceURI, System.Xml.XmlDocument doc)
			:base(prefix, localName, namespaceURI, doc)
		{
			mutexPointInElem = new System.Threading.Mutex();
			_pathSegList = new CSVGPathSegList();
			_normalizedPathSegList = new CSVGPathSegList();
			_animatedPathSegList = new CSVGPathSegList();
			_animatedNormalizedPathSegList = new CSVGPathSegList();
			// Created here so the first CacheGraphicsPath call has a path to dispose.
			_graphicspath = new GraphicsPath();
			_pathSegList.clear();
			_pathLength = null;
		}

		/// <summary>
		/// Returns the live drawing path, not a copy; OnDraw changes its FillMode and clones it
		/// only for the gradient pre-fill.
		/// </summary>
		public GraphicsPath AssembledPath
		{
			get
			{
				return _graphicspath;
			}
		}


		/// <summary>
		/// Rebuilds the drawing path from the base list (bAnim false) or the animated list (bAnim
		/// true), clones it for hit testing and takes _bbox from the clone, all under
		/// mutexPointInElem. If building throws, the mutex is released and _bbox keeps its old
		/// value, while the new path holds whatever SetSVGPath added before the exception.
		/// </summary>
		internal void CacheGraphicsPath(bool bAnim)
		{
			mutexPointInElem.WaitOne();
			try
			{
				// The old paths are disposed first, so any reference obtained earlier through
				// AssembledPath is unusable after this point.
				this._graphicspath.Dispose();
				if(_graphicsPathForHitTest != null)
					_graphicsPathForHitTest.Dispose();

				_graphicspath = new GraphicsPath();
				// SetSVGPath returns false for an empty list or one without a leading moveto; that
				// result is not checked, and the new path simply stays empty.
				if(!bAnim)
					SetSVGPath(this._pathSegList, _graphicspath);
				else
					SetSVGPath(this.animatedPathSegList, _graphicspath);
				// A separate copy: OnDraw sets FillMode on _graphicspath, which does not change
				// this clone.
				this._graphicsPathForHitTest = _graphicspath.Clone() as GraphicsPath;
			}
			catch(Exception ee)
			{
				ee = ee;
				mutexPointInElem.ReleaseMutex();
				return;
			}
			// The bounds are in the path's own coordinates; PointInElement transforms its point
			// before comparing.
			this._bbox = _graphicsPathForHitTest.GetBounds();
			mutexPointInElem.ReleaseMutex();
		}

		/// <summary>
		/// Reads the commands from the "d" attribute and fills the gp argument
		/// with the lines and figures 
		/// </summary>
		internal static bool SetSVGPath(ISvgPathSegList pathSegments, GraphicsPath graphicspath)
		{
			// Walks the segments once, keeping three points: lp is the current point, lcp is the
			// start of the current figure, and pp is the last control point used by smooth curves.
			// Absolute and relative forms differ only in adding lp to each coordinate. Returns
			// false without touching graphicspath when the list is empty or does not begin with a
			// moveto, otherwise true.
			ulong l1 = pathSegments.numberOfItems;
			// there is nothing to draw
			if(l1 == 0) return false;
			
			// lp to keep last point
			PointF lp = new PointF();
			// lcp to keep the start point of the current figure
			PointF lcp = new PointF();
			// pp equals lp after moves, lines and arcs, so a smooth curve that follows them
			// reflects onto the current point itself.
			PointF pp = new PointF();
			// the first command must be a MoveTo command (possible implicite)
			SVGPathSegType pt = pathSegments.getItem(0).pathSegType;
			
			// A leading relative moveto is accepted like an absolute one; since lp starts at
			// (0,0), its offsets act as absolute coordinates.
			if(pt == SVGPathSegType.PATHSEG_MOVETO_REL)
				pt = SVGPathSegType.PATHSEG_MOVETO_ABS;
			if(pt != SVGPathSegType.PATHSEG_MOVETO_ABS)
				return false;
			for(ulong i = 0 ; i < l1 ; i++)
			{
				// the command type
				pt = pathSegments.getItem(i).pathSegType;
				switch(pt)
				{
					// Unknown segments add nothing and leave lp, lcp and pp unchanged.
					case SVGPathSegType.PATHSEG_UNKNOWN:{
						continue;
					}
					case SVGPathSegType.PATHSEG_CLOSEPATH:
						{
							// Closing returns the current point to the figure start, so a
							// following relative segment is measured from there; pp is reset so no
							// reflection carries over.
							pp = lp = lcp;
							graphicspath.CloseFigure();
							continue;
						}
					case SVGPathSegType.PATHSEG_MOVETO_ABS:
						{
							// create a Move To command
							ISvgPathSegMovetoAbs curr = (ISvgPathSegMovetoAbs)pathSegments.getItem(i);
							lp.X = curr.x;
							lp.Y = curr.y;
							pp = lcp = lp;
							// StartFigure makes the next segment begin a new figure instead of
							// connecting to the previous one.
							graphicspath.StartFigure();
							break;
						}
					case SVGPathSegType.PATHSEG_MOVETO_REL:
						{
							// create a Move To command
							ISvgPathSegMovetoRel curr = (ISvgPathSegMovetoRel)pathSegments.getItem(i);
							
							// Offsets add to the current point: from (10,20), an offset of (5,-5)
							// moves to (15,15).
							lp.X = curr.x + lp.X;
							lp.Y = curr.y + lp.Y;
							pp = lcp = lp;
							graphicspath.StartFigure();
							break;
						}
					case SVGPathSegType.PATHSEG_LINETO_ABS:
					case SVGPathSegType.PATHSEG_LINETO_REL:
						{
							PointF pnew;

							if(pt == SVGPathSegType.PATHSEG_LINETO_ABS)
							{
								// create a LinetoCommand
								ISvgPathSegLinetoAbs curr = (ISvgPathSegLinetoAbs)pathSegments.getItem(i);
								pnew = new PointF(curr.x, curr.y);
							}
							else
							{
								// create a LinetoCommand
								ISvgPathSegLinetoRel curr = (ISvgPathSegLinetoRel)pathSegments.getItem(i);
								// Relative line: from lp (15,15), an offset of (5,0) ends at
								// (20,15).
								pnew = new PointF( curr.x + lp.X, curr.y + lp.Y);
							}
							// Each line starts at lp, so consecutive segments of one figure stay
							// connected.
							graphicspath.AddLine(lp, pnew);
							pp = lp = pnew;
							break;
						}
					case SVGPathSegType.PATHSEG_CURVETO_CUBIC_ABS:
						{
							// create a bezier
							ISvgPathSegCurvetoCubicAbs curr = (ISvgPathSegCurvetoCubicAbs)pathSegments.getItem(i);

							// pp records the second control point so a following smooth command
							// can mirror it.
							graphicspath.AddBezier(lp.X, lp.Y, curr.x1, curr.y1, curr.x2, curr.y2,curr.x ,curr.y);
							lp.X = curr.x;
							lp.Y = curr.y;
							pp.X = curr.x2;
							pp.Y = curr.y2;
							break;
						}
					case SVGPathSegType.PATHSEG_CURVETO_CUBIC_REL:
						{
							// create a bezier
							ISvgPathSegCurvetoCubicRel curr = (ISvgPathSegCurvetoCubicRel)pathSegments.getItem(i);

							// All control points are relative to the start point lp, so pp is
							// computed before lp advances.
							graphicspath.AddBezier(lp.X, lp.Y,curr.x1+lp.X, curr.y1+lp.Y, curr.x2+lp.X, curr.y2+lp.Y,curr.x+lp.X ,curr.y+lp.Y);
							pp.X = curr.x2+lp.X;
							pp.Y = curr.y2+lp.Y;
							lp.X += curr.x;
							lp.Y += curr.y;
							break;
						}
					case SVGPathSegType.PATHSEG_CURVETO_QUADRATIC_ABS:
						{
							// create a bezier
							ISvgPathSegCurvetoQuadraticAbs curr = (ISvgPathSegCurvetoQuadraticAbs)pathSegments.getItem(i);
							// Converts the quadratic to a cubic: each cubic control point lies two
							// thirds of the way from an endpoint toward the quadratic control
							// point. Example: start (0,0), control (3,3) and end (6,0) give cubic
							// controls (2,2) and (4,2).
							float x = (lp.X + 2 * curr.x1)/3;
							float y = (lp.Y + 2 * curr.y1)/3;
							float x2 = (curr.x + 2 * curr.x1)/3;
							float y2 = (curr.y + 2 * curr.y1)/3;
							graphicspath.AddBezier(lp.X, lp.Y, x, y, x2, y2, curr.x, curr.y);
							lp.X = curr.x;
							lp.Y = curr.y;
							// pp keeps the quadratic control point, not a cubic one, for later
							// reflection.
							pp.X = curr.x1;
							pp.Y = curr.y1;
							break;
						}
					case SVGPathSegType.PATHSEG_CURVETO_QUADRATIC_REL:
						{
							// create a bezier
							ISvgPathSegCurvetoQuadraticRel curr = (ISvgPathSegCurvetoQuadraticRel)pathSegments.getItem(i);
							// Same conversion with a relative control point: (3*lp + 2*x1)/3
							// equals lp + 2*x1/3, and the end point is lp + x.
							float x = (3 * lp.X + 2 * curr.x1)/3;
							float y = (3 * lp.Y + 2 * curr.y1)/3;
							float x2 = (curr.x + 2 * curr.x1 + 3*lp.X)/3;
							float y2 = (curr.y + 2 * curr.y1 + 3*lp.Y)/3;
							graphicspath.AddBezier(lp.X, lp.Y, x, y,x2, y2, curr.x + lp.X, curr.y + lp.Y);
							pp.X = curr.x1 + lp.X;
							pp.Y = curr.y1 + lp.Y;
							lp.X += curr.x;
							lp.Y += curr.y;
							break;
						}
					case SVGPathSegType.PATHSEG_ARC_ABS:
					case SVGPathSegType.PATHSEG_ARC_REL:
						{
							// create an arc
							ISvgPathSegArcAbs curr = (ISvgPathSegArcAbs)pathSegments.getItem(i);
							bool sweepFlag = curr.sweepFlag;
							bool largeArcFlag = curr.largeArcFlag;
							float r1 = curr.r1;
							float r2 = curr.r2;
							float ang = curr.angle;
							PointF pnew = new PointF(curr.x, curr.y);
							if(pt == SVGPathSegType.PATHSEG_ARC_REL)
							{
								pnew.X += lp.X; pnew.Y += lp.Y;
							}
							// if lp and p are equal the w3c states to stop .
							// They can occur with equal x-y values and also
							// through rounding using high zoom factors
							double x1 = lp.X, y1 = lp.Y;
							double x2 = pnew.X, y2 = pnew.Y;
							if(lp == pnew)
							{
								continue;
							}
							// W3C require different actions for arcs with either r1 or r2 set to zero
							// so we first try to catch this case
							if(r1 == 0 || r2 ==0)
							{
								graphicspath.AddLine((float)x1, (float)y1, (float)x2, (float)y2);
								pp = lp = pnew;
								continue;
							}
							// if needed ensure r1 and r2 positive
							if(r1 < 0)
							{
								r1 = -r1;
							}
							if(r2 < 0)
							{
								r2 = -r2;
							}
							// Step one : Calculate p11 and p21 by a matrix uses ang
							//
							// first generate the x1 and y1 shifted so the origin is the 
							//  mid-point between p and q

							double xShifted = (x1-x2)/2;
							double yShifted = (y1-y2)/2;
							//
							// second generate the values of x1-prime and y1-prime using the matrix
							//   [cos(ang)  sin(ang)]
							//   [ -sin(ang) cos((ang)]
							double cosang=Math.Cos(MiscMath.DegreesToRadians(ang)), 
								sinang=Math.Sin(MiscMath.DegreesToRadians(ang));

							// Rotating by -ang moves into the ellipse's own frame. Example: with
							// ang 0 and endpoints (0,0) and (10,0), xShifted is -5, so x1prime is
							// -5 and y1prime is 0.
							double x1prime = cosang*xShifted + sinang*(yShifted);
							double y1prime = sinang*(-1)*(xShifted) + cosang*yShifted;
							// Step two : Calculate removing out of range radii r1 and r2
							//
							// first test if we should calculate new r1 and r2
							xShifted = x1prime*x1prime/(r1*r1) + y1prime*y1prime/(r2*r2);
							// Radii too small to reach both endpoints are scaled up by the square
							// root of this sum. In the example with r1 = r2 = 2, the sum is 25/4 =
							// 6.25, the scale is 2.5, and both radii become 5.
							if(xShifted > 1) 
							{
								r1 = (float)Math.Sqrt(xShifted) * r1;
								r2 = (float)Math.Sqrt(xShifted) * r2;
							}
							// next calculate the parameter c-prime
							// in the forumalae there is a multiplication with (+/-) 1,
							// this is done later in the calculation of cx and cy

							// first : calculate the Square of the enumerator
							xShifted = Math.Pow(r1,2)*Math.Pow(r2,2) - Math.Pow(r1,2)*Math.Pow(y1prime,2) - Math.Pow(r2,2)*Math.Pow(x1prime,2);
							// second : calculate the denominator
							yShifted = Math.Pow(r1,2)*Math.Pow(y1prime,2) + Math.Pow(r2,2)*Math.Pow(x1prime,2);
							// In the example the numerator is 625 - 0 - 625 = 0, so cprime is 0
							// and the center is the midpoint (5,0).
							double cprime = Math.Sqrt(xShifted/yShifted);
							// A slightly negative numerator from rounding after scaling, or 0/0,
							// yields NaN; 0 puts the center at the midpoint.
							if(Double.IsNaN(cprime))
							{
								cprime = 0;
							}
							// The sign chooses which of the two possible centers is used: it is
							// negated when both flags are equal.
							if(sweepFlag == largeArcFlag)
							{
								cprime *= (-1);
							}
							double cxprime = cprime*(r1*y1prime/r2);
							double cyprime = cprime*(r2*x1prime/r1)*(-1);
							// Step three : Calculate the parameter 'c'
							// 
							// copy the matrix from step one used with the inverted angle
							// to calculate cx and cy
							xShifted = cosang*cxprime + (-1)*sinang*cyprime;
							yShifted = sinang*cxprime + cosang*cyprime;
							// do the calculation
							double cx = (x1+x2)/2 + xShifted;
							double cy = (y1+y2)/2 + yShifted;
							//
							// Step four : calculate the angles
							// use the vectors
							//   u = [(x1' - cx')/rx , (y1' - cy')/ry ]
							//   v = [(-x1' - cx')/rx, (-y1' - cy')/ry ]
							PointF cp = new PointF((float)cx, (float)cy);

							// Rotating both endpoints by -ang about the center undoes the ellipse
							// rotation, so the axis-aligned angles AddArc expects can be measured.
							System.Drawing.Drawing2D.Matrix m = new System.Drawing.Drawing2D.Matrix();
							m.RotateAt(-ang, cp);
							PointF p1 = new PointF((float)x1, (float)y1);
							PointF p2 = new PointF((float)x2, (float)y2);
							PointF[] points = {p1, p2};

							m.TransformPoints(points);
							PointF Xaxis = new PointF(1,0);
							PointF u = new PointF(points[0].X-(float)cx,points[0].Y-(float)cy);
							// startAngle is measured from the x-axis to the start vector, and
							// sweepAngle from the start vector to the end vector, both from the
							// center cp.
							double startAngle = MiscMath.AngleByVectorsInDegrees2(Xaxis, u);
							Xaxis = u;
							u = new PointF(points[1].X-(float)cx,points[1].Y-(float)cy);
							float sweepAngle = (float)MiscMath.AngleByVectorsInDegrees2(Xaxis, u);
							// With sweepFlag set the sweep is made non-negative, otherwise
							// non-positive, by one 360-degree step; GDI+ measures positive arc
							// angles clockwise on the y-down surface.
							if(sweepFlag)
							{
								if( sweepAngle < 0 )
									sweepAngle += 360 ;
							}
							else
							{
								if( sweepAngle > 0 )
									sweepAngle -= 360 ;
							}
							System.Drawing.Drawing2D.Matrix m2 = new System.Drawing.Drawing2D.Matrix();
							m2.RotateAt(ang, cp);
							// The arc is built axis-aligned in its own path around cp, then
							// rotated back by ang about cp. In the example its rectangle runs from
							// (0,-5) to (10,5).
							System.Drawing.Drawing2D.GraphicsPath apath = new System.Drawing.Drawing2D.GraphicsPath();
							apath.AddArc((float)(cx-r1), (float)(cy-r2), (float)(r1*2), (float)(r2*2), (float)startAngle, sweepAngle);
							apath.Transform(m2);

							// connect true joins the arc's start to the last point of the current
							// figure.
							graphicspath.AddPath(apath, true);
							// pp follows lp after an arc, so a following smooth curve does not
							// reflect anything.
							pp = lp = pnew;
							break;
						}
					case SVGPathSegType.PATHSEG_LINETO_HORIZONTAL_ABS:
					case SVGPathSegType.PATHSEG_LINETO_HORIZONTAL_REL:
						{
							PointF pnew;

							if(pt == SVGPathSegType.PATHSEG_LINETO_HORIZONTAL_ABS)
							{
								ISvgPathSegLinetoHorizontalAbs curr = (ISvgPathSegLinetoHorizontalAbs)pathSegments.getItem(i);
								// Horizontal lines keep lp.Y; the vertical ones below keep lp.X.
								pnew = new PointF(curr.x, lp.Y);
							}
							else
							{
								ISvgPathSegLinetoHorizontalRel curr = (ISvgPathSegLinetoHorizontalRel)pathSegments.getItem(i);
								pnew = new PointF( curr.x + lp.X, lp.Y);
							}
							graphicspath.AddLine(lp, pnew);
							pp = lp = pnew;
							break;
						}
					case SVGPathSegType.PATHSEG_LINETO_VERTICAL_ABS:
					case SVGPathSegType.PATHSEG_LINETO_VERTICAL_REL:
						{
							PointF pnew;

							if(pt == SVGPathSegType.PATHSEG_LINETO_VERTICAL_ABS)
							{
								// create a LinetoCommand
								ISvgPathSegLinetoVerticalAbs curr = (ISvgPathSegLinetoVerticalAbs)pathSegments.getItem(i);
								pnew = new PointF(lp.X, curr.y);
							}
							else
							{
								// create a LinetoCommand
								ISvgPathSegLinetoVerticalRel curr = (ISvgPathSegLinetoVerticalRel)pathSegments.getItem(i);
								pnew = new PointF( lp.X, curr.y + lp.Y);
							}
							graphicspath.AddLine(lp, pnew);
							pp = lp = pnew;
							break;
						}
					case SVGPathSegType.PATHSEG_CURVETO_CUBIC_SMOOTH_ABS:
						{
							// create a bezier start / control point is last control point of
							// the prev. curve/bezier, mirrored over the current point 
							// if the prev. one don't exists it's the current point
							PointF cp = new PointF();
							// Reflects pp through lp: cp = 2*lp - pp. Example: lp (10,10) and pp
							// (8,6) give cp (12,14). After a line, move or arc pp equals lp, so cp
							// is lp.
							cp.X = lp.X +  (pp.X-lp.X)*(-1f);
							cp.Y = lp.Y +  (pp.Y-lp.Y)*(-1f);
							ISvgPathSegCurvetoCubicSmoothAbs curr = (ISvgPathSegCurvetoCubicSmoothAbs)pathSegments.getItem(i);
							graphicspath.AddBezier(lp.X, lp.Y,cp.X, cp.Y,curr.x2 ,curr.y2,curr.x,curr.y);
							lp.X = curr.x;
							lp.Y = curr.y;
							pp.X = curr.x2;
							pp.Y = curr.y2;							 
							break;
						}
					case SVGPathSegType.PATHSEG_CURVETO_CUBIC_SMOOTH_REL:
						{
							// create a bezier start / control point is last control point of
							// the prev. curve/bezier, mirrored over the current point
							// if the prev. one don't exists it's the current point
							PointF cp = new PointF();
							cp.X = lp.X +  (pp.X-lp.X)*(-1f);
							cp.Y = lp.Y +  (pp.Y-lp.Y)*(-1f);
							ISvgPathSegCurvetoCubicSmoothRel curr = (ISvgPathSegCurvetoCubicSmoothRel)pathSegments.getItem(i);

							// The second control point and the endpoint are relative to lp, so lp
							// advances only after pp is set.
							graphicspath.AddBezier(lp.X, lp.Y, cp.X, cp.Y, curr.x2+lp.X, curr.y2+lp.Y,curr.x+lp.X ,curr.y+lp.Y);
							pp.X = curr.x2+lp.X;
							pp.Y = curr.y2+lp.Y;
							lp.X += curr.x;
							lp.Y += curr.y;
							break;
						}
					case SVGPathSegType.PATHSEG_CURVETO_QUADRATIC_SMOOTH_ABS:
						{
							// create a bezier start / control point is last control point of
							// the prev. curve/bezier, mirrored over the current point
							// if the prev. one don't exists it's the current point
							PointF cp = new PointF();
							cp.X = lp.X +  (pp.X-lp.X)*(-1f);
							cp.Y = lp.Y +  (pp.Y-lp.Y)*(-1f);
							ISvgPathSegCurvetoQuadraticSmoothAbs curr = (ISvgPathSegCurvetoQuadraticSmoothAbs)pathSegments.getItem(i);

							// The reflected point acts as the quadratic control point and is
							// converted to cubic controls with the same two-thirds rule.
							float x = (lp.X + 2 * cp.X)/3;
							float y = (lp.Y + 2 * cp.Y)/3;
							float x2 = (curr.x + 2 * cp.X)/3;
							float y2 = (curr.y + 2 * cp.Y)/3;
							graphicspath.AddBezier(lp.X, lp.Y, x, y, x2, y2, curr.x, curr.y);
							lp.X = curr.x;
							lp.Y = curr.y;
							// Storing the reflected point lets a chain of smooth quadratics keep
							// mirroring the previous control point.
							pp = cp;
							break;
						}
					case SVGPathSegType.PATHSEG_CURVETO_QUADRATIC_SMOOTH_REL:
						{
							// create a bezier start / control point is last control point of
							// the prev. curve/bezier, mirrored over the current point
							// if the prev. one don't exists it's the current point
							PointF cp = new PointF();
							cp.X = lp.X +  (pp.X-lp.X)*(-1f);
							cp.Y = lp.Y +  (pp.Y-lp.Y)*(-1f);
							ISvgPathSegCurvetoQuadraticSmoothRel curr = (ISvgPathSegCurvetoQuadraticSmoothRel)pathSegments.getItem(i);

							float x = (lp.X + 2 * cp.X)/3;
							float y = (lp.Y + 2 * cp.Y)/3;
							// cp is already absolute, so only the relative endpoint gets lp added:
							// (curr.x + lp.X + 2*cp.X)/3.
							float x2 = (curr.x + 2 * cp.X + lp.X)/3;
							float y2 = (curr.y + 2 * cp.Y + lp.Y)/3;
							graphicspath.AddBezier(lp.X, lp.Y, x, y, x2, y2,curr.x + lp.X, curr.y + lp.Y);
							lp.X += curr.x;
							lp.Y += curr.y;
							pp = cp;
							break;
						}
				}
			}
			return true;
		}


		#region Accessors
		public ISvgPathSegList animatedNormalizedPathSegList
		{
			get{return _animatedNormalizedPathSegList;}
		}
		/// <summary>
		/// Returns the stored list itself; items added through it are drawn at the next OnDraw that
		/// has bNeedToCachePath set.
		/// </summary>
		public ISvgPathSegList animatedPathSegList
		{
			get{return _animatedPathSegList;}
		}
		public ISvgPathSegList normalizedPathSegList
		{
			get{return _normalizedPathSegList;}
		}
		public ISvgAnimatedNumber pathLength
		{
			get{return _pathLength;}
		}
		/// <summary>
		/// Returns the stored base list itself; changes through it reach the drawing path at the
		/// next Reset.
		/// </summary>
		public ISvgPathSegList pathSegList
		{
			get{return _pathSegList;}
		}
		#endregion

		#region  Methods
		/// <summary>
		/// Each factory creates a detached segment holding the given values; none of them adds it
		/// to any list.
		/// </summary>
		public ISvgPathSegArcAbs createSVGPathSegArcAbs(float x, float y, float r1, float r2, float angle, bool largeArcFlag, bool sweepFlag)
		{
			ISvgPathSegArcAbs arc = new CSVGPathSegArcAbs();
			arc.x = x;
			arc.y = y;
			arc.r1 = r1;
			arc.r2 = r2;
			arc.angle = angle;
			arc.largeArcFlag = largeArcFlag;
			arc.sweepFlag = sweepFlag;
			return arc;
		}

		public ISvgPathSegArcRel createSVGPathSegArcRel(float x, float y, float r1, float r2, float angle, bool largeArcFlag, bool sweepFlag)
		{
			CSVGPathSegArcRel arc = new CSVGPathSegArcRel();
			arc.x = x;
			arc.y = y;
			arc.r1 = r1;
			arc.r2 = r2;
			arc.angle = angle;
			arc.largeArcFlag = largeArcFlag;
			arc.sweepFlag = sweepFlag;
			return arc;
		}

		public ISvgPathSegClosePath createSVGPathSegClosePath()
		{
			return new CSVGPathSegClosePath();
		}

		public ISvgPathSegCurvetoCubicAbs createSVGPathSegCurvetoCubicAbs(float x, float y, float x1, float y1, float x2, float y2)
		{
			CSVGPathSegCurvetoCubicAbs curve = new CSVGPathSegCurvetoCubicAbs();
			curve.x = x;
			curve.y = y;
			curve.x1 = x1;
			curve.y1 = y1;
			curve.x2 = x2;
			curve.y2 = y2;
			return curve;
		}

		public ISvgPathSegCurvetoCubicRel createSVGPathSegCurvetoCubicRel(float x, float y, float x1, float y1, float x2, float y2)
		{
			CSVGPathSegCurvetoCubicRel curve = new CSVGPathSegCurvetoCubicRel();
			curve.x = x;
			curve.y = y;
			curve.x1 = x1;
			curve.y1 = y1;
			curve.x2 = x2;
			curve.y2 = y2;
			return curve;
		}

		public ISvgPathSegCurvetoCubicSmoothAbs createSVGPathSegCurvetoCubicSmoothAbs(float x, float y, float x2, float y2)
		{
			CSVGPathSegCurvetoCubicSmoothAbs curve = new CSVGPathSegCurvetoCubicSmoothAbs();
			curve.x = x;
			curve.y = y;
			curve.x2 = x2;
			curve.y2 = y2;
			return curve;
		}

		public ISvgPathSegCurvetoCubicSmoothRel createSVGPathSegCurvetoCubicSmoothRel(float x, float y, float x2, float y2)
		{
			CSVGPathSegCurvetoCubicSmoothRel curve = new CSVGPathSegCurvetoCubicSmoothRel();
			curve.x = x;
			curve.y = y;
			curve.x2 = x2;
			curve.y2 = y2;
			return curve;
		}

		public ISvgPathSegCurvetoQuadraticAbs createSVGPathSegCurvetoQuadraticAbs(float x, float y, float x1, float y1)
		{
			CSVGPathSegCurvetoQuadraticAbs curve = new CSVGPathSegCurvetoQuadraticAbs();
			curve.x = x;
			curve.y = y;
			curve.x1 = x1;
			curve.y1 = y1;
			return curve;
		}

		public ISvgPathSegCurvetoQuadraticRel createSVGPathSegCurvetoQuadraticRel(float x, float y, float x1, float y1)
		{
			CSVGPathSegCurvetoQuadraticRel curve = new CSVGPathSegCurvetoQuadraticRel();
			curve.x = x;
			curve.y = y;
			curve.x1 = x1;
			curve.y1 = y1;
			return curve;
		}

		public ISvgPathSegCurvetoQuadraticSmoothAbs createSVGPathSegCurvetoQuadraticSmoothAbs(float x, float y)
		{
			CSVGPathSegCurvetoQuadraticSmoothAbs curve = new CSVGPathSegCurvetoQuadraticSmoothAbs();
			curve.x = x;
			curve.y = y;
			return curve;
		}

		public ISvgPathSegCurvetoQuadraticSmoothRel createSVGPathSegCurvetoQuadraticSmoothRel(float x, float y)
		{
			CSVGPathSegCurvetoQuadraticSmoothRel curve = new CSVGPathSegCurvetoQuadraticSmoothRel();
			curve.x = x;
			curve.y = y;
			return curve;
		}

		public ISvgPathSegLinetoAbs createSVGPathSegLinetoAbs(float x, float y)
		{
			CSVGPathSegLinetoAbs lineTo = new CSVGPathSegLinetoAbs();
			lineTo.x = x;
			lineTo.y = y;
			return lineTo;
		}

		public ISvgPathSegLinetoHorizontalAbs createSVGPathSegLinetoHorizontalAbs(float x)
		{
			CSVGPathSegLinetoHorizontalAbs lineTo = new CSVGPathSegLinetoHorizontalAbs();
			lineTo.x = x;
			return lineTo;
		}

		public ISvgPathSegLinetoHorizontalRel createSVGPathSegLinetoHorizontalRel(float x)
		{
			CSVGPathSegLinetoHorizontalRel lineTo = new CSVGPathSegLinetoHorizontalRel();
			lineTo.x = x;
			return lineTo;		}

		public ISvgPathSegLinetoRel createSVGPathSegLinetoRel(float x, float y)
		{
			CSVGPathSegLinetoRel lineTo = new CSVGPathSegLinetoRel();
			lineTo.x = x;
			lineTo.y = y;
			return lineTo;		}

		public ISvgPathSegLinetoVerticalAbs createSVGPathSegLinetoVerticalAbs(float y)
		{
			CSVGPathSegLinetoVerticalAbs lineTo = new CSVGPathSegLinetoVerticalAbs();
			lineTo.y = y;
			return lineTo;
		}

		public ISvgPathSegLinetoVerticalRel createSVGPathSegLinetoVerticalRel(float y)
		{
			CSVGPathSegLinetoVerticalRel lineTo = new CSVGPathSegLinetoVerticalRel();
			lineTo.y = y;
			return lineTo;		}

		public ISvgPathSegMovetoAbs createSVGPathSegMovetoAbs(float x, float y)
		{
			CSVGPathSegMovetoAbs lineTo = new CSVGPathSegMovetoAbs();
			lineTo.x = x;
			lineTo.y = y;
			return lineTo;		}

		public ISvgPathSegMovetoRel createSVGPathSegMovetoRel(float x, float y)
		{
			CSVGPathSegMovetoRel lineTo = new CSVGPathSegMovetoRel();
			lineTo.x = x;
			lineTo.y = y;
			return lineTo;		}

		public ulong getPathSegAtLength(float distance)
		{
			return 0;
		}

		public ISvgPoint getPointAtLength(float distance)
		{
			return new CSVGPoint();
		}

		public float getTotalLength()
		{
			return 0;
		}
		/// Part of SVG Load Handling
		internal override SVGResult LoadSVGElementFromXMLNode(string attrName, string attrValue)
		{
			// Only "d" is handled here: the base list is cleared and, unless the value is empty,
			// refilled from the trimmed value; other attributes go to the base class. Any
			// exception, such as a float.Parse or index error from ParseCommands, is stored in
			// LastException and reported as SVGResult.Exception. The list then keeps the segments
			// appended before the failure. Neither the animated list nor bNeedToCachePath is
			// touched here.
			try
			{
					if(attrName=="d")
					{
						string commands = attrValue;
						_pathSegList.clear();
						if(commands!="")
							ParseCommands(commands.Trim(), _pathSegList);
					}
					else
						return base.LoadSVGElementFromXMLNode(attrName, attrValue);
			}
			catch(Exception e)
			{
				LastException = e;
				return SVGResult.Exception;
			}
			return SVGResult.OK;
		}

		internal override bool LoadValueOnNodeChange(string attributeName, string attributeValue)
		{
			// Runs the base handler first. For "d" it reparses the base list, copies its items
			// into the animated list and flags the path for rebuild on the next OnDraw; parse
			// exceptions are not caught here. For any attribute name, the result says whether the
			// base list holds segments.
			base.LoadValueOnNodeChange (attributeName, attributeValue);

			switch(attributeName)
			{
				case "d":
					bNeedToCachePath = true;
					_pathSegList.clear(); 
					ParseCommands(attributeValue, _pathSegList); 
					_animatedPathSegList.clear(); 
					for(uint i=0 ; i<_pathSegList.numberOfItems ; i++)
					{
						_animatedPathSegList.appendItem(_pathSegList.getItem(i));
					}
					break;
			}
			if(this._pathSegList.numberOfItems==0)
				return false;
			return true;
		}

		/// <summary>
		/// Draw order: transforms, children, optional rebuild from the animated list, fill, stroke,
		/// markers, then state restore. The rebuild takes and releases the mutex on its own before
		/// this method waits on it.
		/// </summary>
		internal override void OnDraw(Graphics g)
		{
			// Either hidden flag skips everything, children included.
			if(Display == objectVisibilityType.VISIBILITY_HIDDEN) return;
			if(Visibility == objectVisibilityType.VISIBILITY_HIDDEN) return;
			GraphicsState gs = ApplyTransforms(this, g);

			if(this.HasChildNodes)
				Draw(this, g);

			if(this.bNeedToCachePath)
				CacheGraphicsPath(true);

			bNeedToCachePath = false;
			// A failed wait is ignored and drawing continues.
			try
			{
				mutexPointInElem.WaitOne();
			}
			catch(Exception)
			{
			}
			Brush brush = GetBrush(this) ;

			try
			{
				// The gradient pre-fill gets a clone, so it cannot alter the drawing path. If it
				// throws, the graphics state is restored and the mutex released, and the method
				// returns without fill, stroke or markers.
				PreFillPathGradient(brush, (GraphicsPath)this.AssembledPath.Clone(), g);				
			}
			catch(Exception ee)
			{
				ee = ee;
				if(gs != null)
					g.Restore(gs);
				mutexPointInElem.ReleaseMutex();
				return;
			}

			if(brush != null) 
			{
				SVGFillRule fillrule;
				SolidBrush sb = new SolidBrush(Color.Empty);
				if(brush == sb)
				{
					fillrule = SVGFillRule.SVG_FILL_RULE_NOFILL;
				}
				else
				{
					fillrule = SVGFillRule.SVG_FILL_RULE_SOLID;
				}
				sb.Dispose();

				// An explicit fill-rule of evenodd or nonzero overrides the default; any other
				// value keeps it.
				switch(GetAttribute("fill-rule"))
				{
					case "evenodd":
						fillrule = SVGFillRule.SVG_FILL_RULE_EVENODD;
						break;
					case "nonzero":
						fillrule = SVGFillRule.SVG_FILL_RULE_NONZERO; 
						break;
				}

				// evenodd maps to GDI+ Alternate; nonzero and the solid default map to Winding.
				// FillMode is set on the drawing path itself. The no-fill value matches no case,
				// so nothing is filled.
				switch(fillrule)
				{
					case SVGFillRule.SVG_FILL_RULE_NONZERO:
						AssembledPath.FillMode = System.Drawing.Drawing2D.FillMode.Winding; 
						g.FillPath(brush, this.AssembledPath);
						break;
					case SVGFillRule.SVG_FILL_RULE_SOLID:
						AssembledPath.FillMode = System.Drawing.Drawing2D.FillMode.Winding; 
						g.FillPath(brush, this.AssembledPath);
						break;
					case SVGFillRule.SVG_FILL_RULE_EVENODD:
						AssembledPath.FillMode = System.Drawing.Drawing2D.FillMode.Alternate; 
						g.FillPath(brush, this.AssembledPath);
						break;
				}
				// The brush from GetBrush is disposed here once filling is done.
				brush.Dispose();
			}

			Pen pen = null;
			try
			{
				// Stroke failures are swallowed so markers and cleanup still run.
				pen = GetPen(this);
				if(pen != null)
				{
					g.DrawPath(pen, this.AssembledPath);
					pen.Dispose();
				}
			}
			catch(Exception ee)
			{
				ee = ee;
			}

			// Each marker call gets two path points: for the start, the second point and then the
			// first; for the end, the second-to-last and then the last. Both checks need at least
			// two points, and PathPoints also includes Bezier control points.
			if(HasAttribute("marker-start") && this.AssembledPath.PointCount > 1)
			{
				AddMarkers(g, this, 0, 
					this.AssembledPath.PathPoints[1], this.AssembledPath.PathPoints[0]);
			}

			if(HasAttribute("marker-end") && this.AssembledPath.PointCount > 1)
			{
				AddMarkers(g, this, 1, this.AssembledPath.PathPoints[this.AssembledPath.PointCount-2], this.AssembledPath.PathPoints[this.AssembledPath.PointCount-1]);
			}

			// Released before restoring the graphics state; the early return after the pre-fill
			// also releases it.
			mutexPointInElem.ReleaseMutex();
			if(gs != null)
				g.Restore(gs);
		}

		/// <summary>
		/// Works in two passes. First the string is split into tokens: numbers and single command
		/// letters, with commas, spaces and other characters only separating them. Then each
		/// command letter takes its fixed number of following number tokens and appends one segment
		/// to pathSegList. Example: "M10,20L30-5" gives the tokens M, 10, 20, L, 30, -5.
		/// </summary>
		internal static bool ParseCommands(string CommandsString, CSVGPathSegList pathSegList)
		{

			CommandsString.Trim();

			StringCollection CommandsList = new StringCollection();
			
			int l = CommandsString.Length;
			for(int i=0 ; i<l ; i++)
			{
				string Coords = "";
				char tmp = CommandsString[i];
				// A number token starts with a digit, a sign or a decimal point. A sign inside a number is taken
				// only right after e or E, so "10-5" splits into "10" and "-5", while "1e-5" stays
				// one token.
				if(Char.IsDigit(tmp) || tmp=='-' || tmp == '+' || tmp == '.')
				{
					Coords += tmp;
					while(true)
					{
						// Stops the number at the end of the string.
						if(CommandsString.Length == i+1)
							break;

						if(Char.IsDigit( CommandsString[i+1] ) || CommandsString[i+1]=='.')
						{
							Coords += CommandsString[i+1];
							i++;
							continue;
						}
						if(CommandsString[i+1]=='-' || CommandsString[i+1]=='+')
						{
							if(Coords.Length!=0 && Coords[Coords.Length-1] != 'e' && Coords[Coords.Length-1]!='E')
								break;
							Coords += CommandsString[i+1];
							i++;
							continue;
						}
						// An e or E inside a number is kept, so an exponent stays in the same
						// token.
						if(CommandsString[i+1]=='e'|| CommandsString[i+1]=='E')
						{
							Coords += CommandsString[i+1];
							i++;
							continue;
						}
						break;
					}
					CommandsList.Add(Coords);
					continue;
				}
				if(Char.IsLetter(tmp) )
				{
					// A standalone e or E is skipped, so it never becomes a command.
					if(tmp=='e' || tmp =='E')
						continue;
					Coords += tmp;
					CommandsList.Add(Coords);
					continue;
				}
			}

			l = CommandsList.Count;

			for(int i=0 ; i<l ; i++)
			{
				string cmd = CommandsList[i];
				cmd.Trim();
				if(cmd.Length==0)
					continue;

				char c = cmd[0];
				// no_args is how many number tokens each command takes; Z and unrecognised letters
				// keep 0.
				int x, no_args=0;
				switch(c)
				{
					case 'A':
					case 'a':
						no_args = 7;
						break;
					case 'C':
					case 'c':
						no_args = 6;
						break;
					case 'H': 
					case 'h': 
						no_args = 1; 
						break;
					case 'L':
					case 'l':
						no_args = 2; 
						break;
					case 'M':
					case 'm':
						no_args = 2; 
						break;
					case 'Q':
					case 'q':
						no_args = 4; 
						break;
					case 'S':
					case 's':
						no_args = 4; 
						break;
					case 'T':
					case 't':
						no_args = 2; 
						break;
					case 'V':
					case 'v':
						no_args = 1; 
						break;
				}

				// Checks that the next no_args tokens are all numbers, stopping at the first
				// letter. Reading past the end of the list throws ArgumentOutOfRangeException from
				// the StringCollection indexer.
				for(x=0 ; x<no_args ; x++)
				{
					if(Char.IsLetter(CommandsList[i+x+1][0]) && CommandsList[i+x+1][0]!='e')
						break;
				}

				// Too few arguments ends parsing; segments already appended are kept and the
				// method still returns true.
				if(x != no_args )
				{
					break;
				}

				switch(c)
				{
					case 'A':
						CSVGPathSegArcAbs curr = new CSVGPathSegArcAbs();
						curr.r1 = float.Parse(CommandsList[i+1], CultureInfo.InvariantCulture);
						curr.r2 = float.Parse(CommandsList[i+2], CultureInfo.InvariantCulture);
						curr.angle = float.Parse(CommandsList[i+3], CultureInfo.InvariantCulture);
						// Arc flags are parsed as integers; any non-zero value sets the flag.
						if(int.Parse(CommandsList[i+4])==0)
							curr.largeArcFlag = false;
						else
							curr.largeArcFlag = true;
						if(int.Parse(CommandsList[i+5])==0)
							curr.sweepFlag = false;
						else
							curr.sweepFlag = true;
						curr.x = float.Parse(CommandsList[i+6], CultureInfo.InvariantCulture);
						curr.y = float.Parse(CommandsList[i+7], CultureInfo.InvariantCulture);
						pathSegList.appendItem(curr);
						break;
					case 'C':
						CSVGPathSegCurvetoCubicAbs curre = new CSVGPathSegCurvetoCubicAbs();
						curre.x1 = float.Parse(CommandsList[i+1], CultureInfo.InvariantCulture);
						curre.y1 = float.Parse(CommandsList[i+2], CultureInfo.InvariantCulture);
						curre.x2 = float.Parse(CommandsList[i+3], CultureInfo.InvariantCulture);
						curre.y2 = float.Parse(CommandsList[i+4], CultureInfo.InvariantCulture);
						curre.x = float.Parse(CommandsList[i+5], CultureInfo.InvariantCulture);
						curre.y = float.Parse(CommandsList[i+6], CultureInfo.InvariantCulture);
						pathSegList.appendItem(curre);
						break;
					case 'H': 
						CSVGPathSegLinetoHorizontalAbs currhe = new CSVGPathSegLinetoHorizontalAbs();
						currhe.x = float.Parse(CommandsList[i+1], CultureInfo.InvariantCulture);
						pathSegList.appendItem(currhe);
						break;
					case 'L':
					{
						CSVGPathSegLinetoAbs currl = new CSVGPathSegLinetoAbs();
						currl.x = float.Parse(CommandsList[i+1], CultureInfo.InvariantCulture);
						currl.y = float.Parse(CommandsList[i+2], CultureInfo.InvariantCulture);
						pathSegList.appendItem(currl);
						break;
					}
					case 'M':
					{
						CSVGPathSegMovetoAbs currm = new CSVGPathSegMovetoAbs();
						currm.x = float.Parse(CommandsList[i+1], CultureInfo.InvariantCulture);
						currm.y = float.Parse(CommandsList[i+2], CultureInfo.InvariantCulture);
						pathSegList.appendItem(currm);
						// After M the command letter becomes L, so extra coordinate pairs become
						// absolute lines; m becomes l below in the same way.
						c = 'L';
						break;
					}
					case 'Q':
					{
						// 0 - cointrol x, 1 - control y, 2 - point x, 3 - point y
						CSVGPathSegCurvetoQuadraticAbs currq = new CSVGPathSegCurvetoQuadraticAbs();
						currq.x1 = float.Parse(CommandsList[i+1], CultureInfo.InvariantCulture);
						currq.y1 = float.Parse(CommandsList[i+2], CultureInfo.InvariantCulture);
						currq.x = float.Parse(CommandsList[i+3], CultureInfo.InvariantCulture);
						currq.y = float.Parse(CommandsList[i+4], CultureInfo.InvariantCulture);
						pathSegList.appendItem(currq);
						break;
					}
					case 'S':
					{
						CSVGPathSegCurvetoCubicSmoothAbs currs = new CSVGPathSegCurvetoCubicSmoothAbs();
						currs.x2 = float.Parse(CommandsList[i+1], CultureInfo.InvariantCulture);
						currs.y2 = float.Parse(CommandsList[i+2], CultureInfo.InvariantCulture);
						currs.x =  float.Parse(CommandsList[i+3], CultureInfo.InvariantCulture);
						currs.y =  float.Parse(CommandsList[i+4], CultureInfo.InvariantCulture);
						pathSegList.appendItem(currs);
						break;
					}
					case 'T':
					{
						CSVGPathSegCurvetoQuadraticSmoothAbs currt = new CSVGPathSegCurvetoQuadraticSmoothAbs();
						currt.x = float.Parse(CommandsList[i+1], CultureInfo.InvariantCulture);
						currt.y = float.Parse(CommandsList[i+2], CultureInfo.InvariantCulture);
						pathSegList.appendItem(currt);
						break;
					}
					case 'V':
					{
						CSVGPathSegLinetoVerticalAbs currv = new CSVGPathSegLinetoVerticalAbs();
						currv.y = float.Parse(CommandsList[i+1], CultureInfo.InvariantCulture);
						pathSegList.appendItem(currv);
						break;
					}
					case 'Z':
					case 'z':
					{
						CSVGPathSegClosePath currz = new CSVGPathSegClosePath() ;
						pathSegList.appendItem(currz);
						break;
					}
					case 'l':
					{
						CSVGPathSegLinetoRel currlr = new CSVGPathSegLinetoRel();
						currlr.x = float.Parse(CommandsList[i+1], CultureInfo.InvariantCulture);
						currlr.y = float.Parse(CommandsList[i+2], CultureInfo.InvariantCulture);
						pathSegList.appendItem(currlr);
						break;
					}
					case 'm':
					{
						CSVGPathSegMovetoRel currlm = new CSVGPathSegMovetoRel();
						currlm.x = float.Parse(CommandsList[i+1], CultureInfo.InvariantCulture);
						currlm.y = float.Parse(CommandsList[i+2], CultureInfo.InvariantCulture);
						pathSegList.appendItem(currlm);
						c = 'l';
						break;
					}
					case 'q':
					{
						// 0 - control x, 1 - control y, 2 - point x, 3 - point y
						CSVGPathSegCurvetoQuadraticRel currqr = new CSVGPathSegCurvetoQuadraticRel();
						currqr.x1 = float.Parse(CommandsList[i+1], CultureInfo.InvariantCulture);
						currqr.y1 = float.Parse(CommandsList[i+2], CultureInfo.InvariantCulture);
						currqr.x = float.Parse(CommandsList[i+3], CultureInfo.InvariantCulture);
						currqr.y = float.Parse(CommandsList[i+4], CultureInfo.InvariantCulture);
						pathSegList.appendItem(currqr);
						break;
					}
					case 's':
					{
						CSVGPathSegCurvetoCubicSmoothRel currsr = new CSVGPathSegCurvetoCubicSmoothRel();
						currsr.x2 = float.Parse(CommandsList[i+1], CultureInfo.InvariantCulture);
						currsr.y2 = float.Parse(CommandsList[i+2], CultureInfo.InvariantCulture);
						currsr.x =  float.Parse(CommandsList[i+3], CultureInfo.InvariantCulture);
						currsr.y =  float.Parse(CommandsList[i+4], CultureInfo.InvariantCulture);
						pathSegList.appendItem(currsr);
						break;
					}
					case 't':
					{
						CSVGPathSegCurvetoQuadraticSmoothRel currtr = new CSVGPathSegCurvetoQuadraticSmoothRel();
						currtr.x = float.Parse(CommandsList[i+1], CultureInfo.InvariantCulture);
						currtr.y = float.Parse(CommandsList[i+2], CultureInfo.InvariantCulture);
						pathSegList.appendItem(currtr);
						break;
					}
					case 'v':
					{
						CSVGPathSegLinetoVerticalRel currvr = new CSVGPathSegLinetoVerticalRel();
						currvr.y = float.Parse(CommandsList[i+1], CultureInfo.InvariantCulture);
						pathSegList.appendItem(currvr);
						break;
					}
					case 'a':
					{
						CSVGPathSegArcRel currar = new CSVGPathSegArcRel();
						currar.r1 = float.Parse(CommandsList[i+1], CultureInfo.InvariantCulture);
						currar.r2 = float.Parse(CommandsList[i+2], CultureInfo.InvariantCulture);
						currar.angle = float.Parse(CommandsList[i+3], CultureInfo.InvariantCulture);
						if(int.Parse(CommandsList[i+4])==0)
							currar.largeArcFlag = false;
						else
							currar.largeArcFlag = true;
						if(int.Parse(CommandsList[i+5])==0)
							currar.sweepFlag = false;
						else
							currar.sweepFlag = true;
						currar.x = float.Parse(CommandsList[i+6], CultureInfo.InvariantCulture);
						currar.y = float.Parse(CommandsList[i+7], CultureInfo.InvariantCulture);
						pathSegList.appendItem(currar);
						break;
					}
					case 'c':
					{
						CSVGPathSegCurvetoCubicRel currer = new CSVGPathSegCurvetoCubicRel();
						currer.x1 = float.Parse(CommandsList[i+1], CultureInfo.InvariantCulture);
						currer.y1 = float.Parse(CommandsList[i+2], CultureInfo.InvariantCulture);
						currer.x2 = float.Parse(CommandsList[i+3], CultureInfo.InvariantCulture);
						currer.y2 = float.Parse(CommandsList[i+4], CultureInfo.InvariantCulture);
						currer.x = float.Parse(CommandsList[i+5], CultureInfo.InvariantCulture);
						currer.y = float.Parse(CommandsList[i+6], CultureInfo.InvariantCulture);
						pathSegList.appendItem(currer);
						break;
					}
					case 'h': 
					{
						CSVGPathSegLinetoHorizontalRel currhr = new CSVGPathSegLinetoHorizontalRel();
						currhr.x = float.Parse(CommandsList[i+1], CultureInfo.InvariantCulture);
						pathSegList.appendItem(currhr);
						break;
					}
				}

				// Implicit repetition: if a number follows this command's arguments, the last
				// argument token is overwritten with the command letter. i is then set so the
				// loop's i++ lands on it, and the command is parsed again with the next numbers.
				// Example: tokens M,10,20,30,40 give moveto (10,20); token 20 becomes L, and
				// lineto (30,40) follows.
				if(i+x+1 < CommandsList.Count && !Char.IsLetter(CommandsList[i+x+1][0]) )
				{
					CommandsList[i+x] = c.ToString();
					i += x-1;
				}
				else
					i = i+x;
			}
			return true;
		}
	
		/// <summary>
		/// Under the mutex, transforms the point into the path's coordinates and rejects it outside
		/// _bbox. With UseSpecialBrush any point inside the box is a hit. With a transparent or
		/// empty fill, only the outline is tested, using a black pen as wide as StrokeWidth;
		/// otherwise the filled interior is tested, and a path without points gives false.
		/// Exceptions are swallowed and count as no hit.
		/// </summary>
		public override bool PointInElement(PointF pt)
		{
			try
			{
				mutexPointInElem.WaitOne();
				pt = TransformPoint(pt);
				if(_graphicsPathForHitTest == null)
				{
					mutexPointInElem.ReleaseMutex();
					return false;
				}
				if(!_bbox.Contains(pt))
				{
					mutexPointInElem.ReleaseMutex();
					return false;
				}
				if(UseSpecialBrush)
				{
					mutexPointInElem.ReleaseMutex();
					return true;
				}
				bool b = new bool();
				if(this.Fill == Color.Transparent || this.Fill == Color.Empty )
				{
					Pen p = new Pen( Color.Black, StrokeWidth );
					b = this._graphicsPathForHitTest.IsOutlineVisible(pt, p );
					p.Dispose();
					mutexPointInElem.ReleaseMutex();
					return b;
				}
				else
				{
					if(( _graphicsPathForHitTest.PathData!=null)&&( _graphicsPathForHitTest.PathData.Points.Length >0 ))
					{
						if(this._graphicsPathForHitTest.IsVisible(pt))
						{
							mutexPointInElem.ReleaseMutex();
							return true;
						}
					}
				}
			}
			catch(Exception e)
			{
				string s = e.Message;
			}
			// Reached on a miss or after an exception; each earlier return releases the mutex
			// itself.
			mutexPointInElem.ReleaseMutex();
			return false;
		}
		#endregion

		/// <summary>
		/// Rebuilds the drawing path from the base list when it has segments; with an empty list
		/// the old path stays. Child elements are reset next. The animated list is then refilled
		/// from the base list, so animation starts again from the parsed "d".
		/// </summary>
		internal override void Reset()
		{
			base.Reset();
			if(this._pathSegList.numberOfItems != 0)	
				this.CacheGraphicsPath(false);

			foreach(System.Xml.XmlNode nd in this.ChildNodes)
			{
				CSVGElement e = nd as CSVGElement;
				if(e!=null)
					e.Reset();
			}

			this._animatedPathSegList.clear();
			for(uint i = 0 ; i < this._pathSegList.numberOfItems ; i ++)
			{
				_animatedPathSegList.appendItem(_pathSegList.getItem(i));
			}
		}

		/// <summary>
		/// Explicit interface member that forwards both get and set to the class's own IsEmpty.
		/// </summary>
		bool DOM.IXmlElement.IsEmpty
		{
			get { return IsEmpty;}
			set { IsEmpty = value;}
		}

	}
}
