/*
 * Turns an SVG element's fill and stroke styling into GDI+ brushes and pens, and handles marker
 * drawing, cursor lookup and mouse events for drawable shapes. GetBrush and GetPen store what they
 * build on the owning root element's currentBrush and currentPen and dispose the tool they
 * replace, so one set of tools is shared by whichever shape is being drawn. LoadDrawingTools calls
 * both and then sets the font and string format on that same root. CreateSpecialBrush turns a
 * gradient or pattern referenced by id into a brush, and ApplyBrushTransforms folds the referenced
 * element's transform list into it. Hit tests go through PointInElement, and the Fire methods
 * raise the .NET events before the matching string events.
 */
namespace SVGDOM
{
	using System;
	using System.Xml;
	using System.Drawing;
	using System.Drawing.Drawing2D;
	using System.Drawing.Imaging;
	using System.Collections;

	using SVGDOM.Extended;
	using SVGDOM.Internal;

	/// <summary>
	/// Base for shapes that are drawn and can be hit by the mouse; adds brush, pen and marker
	/// building on top of the transformable object behaviour.
	/// </summary>
	class CSVGVisibleShape : CSVGTransformableObject, SupportsMouseEvents
	{
		#region Member Variables
		/// <summary>
		/// Exposed only through BubbleEvents; starts out true.
		/// </summary>
		private bool _BubbleEvents;
		/// <summary>
		/// Reused for every radial gradient: CreateSpecialBrush resets it and adds a new ellipse
		/// before building each PathGradientBrush from it.
		/// </summary>
		protected GraphicsPath _gradientPath;

		/// <summary>
		/// Static, so all shapes share it; InternalMouseMove sets it to the most recent shape that
		/// contained the pointer.
		/// </summary>
		internal static CSVGVisibleShape mouseoverElement;
		#endregion

		#region Constructors and Destructor
		public CSVGVisibleShape(string prefix, string localName, string namespaceURI, XmlDocument doc) : base(prefix, localName, namespaceURI, doc)
		{
			this._gradientPath = new GraphicsPath();
			this._BubbleEvents = true;
		}
		#endregion

		#region CSVGVisibleShape Member Functions
		/// <summary>
		/// Draws the marker-start element when nMarkerStart is 0 and the marker-end element
		/// otherwise. In both cases the marker is placed at endPoint and turned to follow the
		/// startPoint-to-endPoint direction. When the attribute names no marker element, nothing is
		/// drawn.
		/// </summary>
		protected void AddMarkers(System.Drawing.Graphics g, System.Xml.XmlElement element, int nMarkerStart, PointF startPoint, PointF endPoint) 
		{
			GraphicsState state = g.Save();

			// Used only for StrokeWidth, and only when the shape element itself has
			// markerUnits="strokeWidth".
			ISvgQuickStylable quickStyle = element as ISvgQuickStylable;

			if (nMarkerStart == 0)
			{
				// The attribute value is reduced to an id and looked up in the owner document; a
				// missing or non-marker element ends the call.
				string strMarkerStart = MiscStrings.IDFromString(element.GetAttribute("marker-start"));
				ISvgMarkerElement markerStart = element.OwnerDocument.GetElementById(strMarkerStart) as ISvgMarkerElement;
				if (markerStart  == null)
					return;
					
				float v1;  //mouse standard direction vector
				float v2;

				// Graphics.Transform returns a copy, so the combined matrix is built on this copy
				// and assigned back further down.
				Matrix old = g.Transform;
				
				// Matrix calls prepend by default, so the marker's points are handled in reverse
				// call order: first moved by -refX/-refY, then rotated, then scaled, and finally
				// moved to endPoint.
				Matrix m1 = new Matrix();
				//translate to the end of the path
				m1.Translate(endPoint.X, endPoint.Y);
				//scale to the right size
				if (element.GetAttribute("markerUnits") == "strokeWidth") 
				{
					m1.Scale(quickStyle.StrokeWidth, quickStyle.StrokeWidth);
				}
				//calculate v1 and v2
				v1 = endPoint.Y - startPoint.Y;
				// v1 is the y change and v2 the x change along the segment.
				v2 = endPoint.X - startPoint.X;

				// Dividing by v2 = 0 gives infinity, or NaN when both deltas are 0; the NaN case
				// falls back to 0 degrees.
				double Theta = MiscMath.AtanInDegrees(v1/v2);
				if (Double.IsNaN(Theta))
					Theta = 0;
				if (Theta == 0)
					m1.Rotate((float)Theta);

				// The ratio v1/v2 loses which quadrant the segment points into, so the signs pick
				// the offset. For start (10,10) and end (0,0), v1 = v2 = -10, the ratio is 1, and
				// this branch rotates by Theta - 180. Any case not matched, including zero deltas,
				// rotates by Theta + 180.
				if ((v2 < 0) && (v1 < 0))
				{
					m1.Rotate(-180 + (float)Theta);
				}
				else if ((v2 < 0) && (v1 > 0))
				{
					m1.Rotate(0 +(float)Theta);
				}
				else if ((v2 > 0) && (v1 < 0))
				{
					m1.Rotate((float)Theta);
				}
				else
				{
					m1.Rotate((float)Theta + 180);
				}
				//translate coordinates
				m1.Translate(-markerStart.refX.animVal.value, -markerStart.refY.animVal.value);

				// Prepending m1 to the current graphics transform places the marker in the shape's
				// own coordinate space.
				old.Multiply(m1);
				g.Transform = old;
				//call draw method here for the contents
				foreach (XmlNode node in markerStart as XmlNode)
				{
					// Each child of the marker is drawn with the combined transform in place.
					DrawChildNode(node, g);
				}
			}
			else
			{
				// Same steps as the start branch, but for marker-end and with its own quadrant
				// table.
				string strMarkerEnd = MiscStrings.IDFromString(element.GetAttribute("marker-end"));
				ISvgMarkerElement markerEnd = element.OwnerDocument.GetElementById(strMarkerEnd) as ISvgMarkerElement;
				if (markerEnd == null)
					return;
				
				float v1;
				float v2;
				Matrix old = g.Transform;

				Matrix m1 = new Matrix();
				m1.Translate(endPoint.X, endPoint.Y);
				if (element.GetAttribute("markerUnits") == "strokeWidth") 
				{
					m1.Scale(quickStyle.StrokeWidth, quickStyle.StrokeWidth);
				}
				
				v1 = endPoint.Y - startPoint.Y;
				v2 = endPoint.X - startPoint.X;

				double Theta = MiscMath.AtanInDegrees(v1/v2);
				if (double.IsNaN(Theta))
					Theta = 0;
				if (Theta == 0)
					m1.Rotate((float)Theta);

				// End table: both deltas negative rotates by Theta - 180; v2 < 0 with v1 >= 0 by
				// Theta + 180; every other case by Theta alone.
				if ((v2 < 0) && (v1 < 0))
				{
					m1.Rotate(-180 + (float)Theta);
				}
				else if ((v2 < 0) && (v1 >= 0))
				{
					m1.Rotate(180 + (float)Theta);
				}
				else if ((v2 > 0) && (v1 < 0))
				{
					m1.Rotate((float)Theta);
				}
				else
				{
					m1.Rotate((float)Theta);
				}
				m1.Translate(-markerEnd.refX.animVal.value, -markerEnd.refY.animVal.value);
				old.Multiply(m1);
				g.Transform = old;
				foreach (XmlNode node in markerEnd as XmlNode)
				{
					DrawChildNode(node, g);
				}
			}

			// Puts back the graphics state saved on entry, undoing the marker transform.
			g.Restore(state);
		}

		/// <summary>
		/// Multiplies each entry of the node's animated transform list, in index order, into the
		/// brush's current Transform. Only path-gradient, linear-gradient and texture brushes are
		/// handled. Because the matrix is a copy that is written back only after every entry
		/// succeeds, any exception leaves the brush unchanged.
		/// </summary>
		private void ApplyBrushTransforms(Brush brush, XmlNode node)
		{
			ISvgTransformable trans = node as ISvgTransformable;
			if (trans != null)
			{
				// An empty list means the brush is left as it is.
				ulong nTransforms = trans.transform.animVal.numberOfItems;
				if (nTransforms == 0) // nothing to do

					return;

				//get the transfomation matrix of the brush
				PathGradientBrush pgbrush = brush as PathGradientBrush;
				LinearGradientBrush lgbrush = brush as LinearGradientBrush;
				TextureBrush tbrush = brush as TextureBrush;
				
				Matrix m = null;

				if (pgbrush != null)
				{
					// The Transform getters return copies, so the result has to be assigned back
					// below.
					m = pgbrush.Transform;
				}
				else if (lgbrush != null)
				{
					m = lgbrush.Transform;
				}
				else if (tbrush != null)
				{
					m = tbrush.Transform;
				}

				//apply transforms
				
				try
				{
					for (ulong r = 0; r < nTransforms; r++)
					{
						//get transform at index r and add it to the Transform Matrix
						ISvgTransform t = trans.transform.animVal.getItem(r);
						// SVG matrix(a b c d e f) maps to GDI+ elements m11, m12, m21, m22, dx,
						// dy. Each entry is prepended, so for the list "A B" a point is moved by B
						// first and then A, as SVG requires.
						m.Multiply(new Matrix(t.matrix.a, t.matrix.b, t.matrix.c, t.matrix.d, t.matrix.e, t.matrix.f));

					}
				}
				catch (Exception)
				{
					// Also reached for any other brush type, where m is still null when Multiply
					// is called.
					return;
				}

				//if brush is gradient
				if (pgbrush != null)
				{
					//re-set the transform back to the pgbrush.Transform p
					pgbrush.Transform = m;
				}
				else if (lgbrush != null)
				{
					//re-set the transform back to the lgbrush.Transform p
					lgbrush.Transform = m;
				}
				else if (tbrush != null)
				{
					//re-set the transform back to the tbrush.Transform p
					tbrush.Transform = m;
				}
				
			}
		}

		/// <summary>
		/// Finds the element with the given id and builds a linear-gradient, radial-gradient or
		/// texture brush from it. It returns null for any other element, a missing element, an
		/// unresolved href or unusable geometry. Only the pattern branch stores its brush on the
		/// root element.
		/// </summary>
		private Brush CreateSpecialBrush(string stringNodeID, XmlElement element)
		{
			XmlElement xmlnode = element.OwnerDocument.GetElementById(stringNodeID) as XmlElement;
			if (xmlnode == null)
				return null;

			if (xmlnode.LocalName == "linearGradient")
			{
				CSVGLinearGradientElement linear = xmlnode as CSVGLinearGradientElement;
				// When the gradient has an href, the referenced linear gradient replaces it
				// entirely: its coordinates, stops and transforms are used. A reference that does
				// not resolve to a linear gradient gives null.
				if (linear.href.animVal.Length != 0)
				{
					linear = linear.OwnerDocument.GetElementById(linear.href.animVal) as CSVGLinearGradientElement;
					if (linear == null)
						return null;
				}

				ISvgQuickStylable quickStyle = linear as ISvgQuickStylable;
				object o = quickStyle.GetProperty(cssPropertyType.CSS_PROPERTY_COLOR);
				if (o != null)
				{
					// runtimeCurrentColor is static and shared; GetBrush and GetPen read it for
					// fill or stroke set to currentColor.
					CSVGStylableObject.runtimeCurrentColor = (Color)o;
				}

				//initialize brush parameters
				ISvgRect svgrect = ((element as ISvgLocatable).getBBox());
				// Only a box with both width and height zero is rejected here.
				if (svgrect.width == 0.0f && svgrect.height == 0.0f)
					return null;
				// The mode comes from comparing endpoints, not from the angle. x1>x2 with y1>y2
				// gives BackwardDiagonal, y1==y2 gives Horizontal, and x1<x2 with y1<y2 gives
				// ForwardDiagonal. Anything else stays Vertical, for example (0,0) to (0,1).
				LinearGradientMode lgmode = LinearGradientMode.Vertical;
				if ((linear.x1.animVal.value > linear.x2.animVal.value) && (linear.y1.animVal.value > linear.y2.animVal.value))
					lgmode = LinearGradientMode.BackwardDiagonal;
				else if (linear.y1.animVal.value == linear.y2.animVal.value)
					lgmode = LinearGradientMode.Horizontal;
				else if ((linear.x1.animVal.value < linear.x2.animVal.value) && (linear.y1.animVal.value < linear.y2.animVal.value))
					lgmode = LinearGradientMode.ForwardDiagonal;

				//create LinearGradientBrush 
				LinearGradientBrush linearbrush = new LinearGradientBrush(new RectangleF(svgrect.x, svgrect.y, svgrect.width, svgrect.height), Color.White, Color.White, lgmode);
				
				//add stops colors and positions
				System.Collections.ArrayList stops = new System.Collections.ArrayList();
				foreach (XmlNode stop in linear.ChildNodes)
				{
					// Only children whose name is exactly "stop" count.
					if (stop.Name == "stop")
						stops.Add(stop);
				}

				if (stops.Count == 0)
				{
					// A gradient without stops produces no brush, and the brush already made is
					// released.
					linearbrush.Dispose();
					return null;
				}

				// One extra slot is kept so the blend always ends at position 1, which ColorBlend
				// on a linear brush requires; the last stop's color is repeated there.
				Color[] colors = new Color[stops.Count + 1];
				float[] positions = new float[stops.Count + 1];

				positions[stops.Count] = 1;

				ISvgQuickStylable style = element as ISvgQuickStylable;

				int i = 0;
				foreach (object obj in stops)
				{
					ISvgQuickStylable localStyle = obj as ISvgQuickStylable;

					float opacity = localStyle.StopOpacity;
					
					// Element opacities override the stop's own: StopOpacity, then FillOpacity if
					// it is neither 1 nor NaN, then Opacity under the same test. For stop-opacity
					// 0.5, fill-opacity 0.8 and opacity 1, the result is 0.8 and the alpha is
					// (int)(255*0.8) = 204.
					if (style.FillOpacity != 1.0f && !Single.IsNaN(style.FillOpacity))
						opacity = style.FillOpacity;

					if (style.Opacity != 1.0f && !Single.IsNaN(style.Opacity))
						opacity = style.Opacity;

					if (localStyle.StopUsesCurrentColor)
					{
						colors[i] = System.Drawing.Color.FromArgb((int)(255*opacity), localStyle.CurrentColor);
					}
					else
					{
						colors[i] = System.Drawing.Color.FromArgb((int)(255*opacity), localStyle.StopColor);
					}
					
					ISvgStopElemen stop = obj as ISvgStopElemen;
					// The first stop is pinned to 0 as the blend requires. Later offsets are used
					// as given, without the ordering that GetPositions applies for radial
					// gradients.
					if (i == 0) //first point offset is always 0
						positions[i] = 0;
					else
						positions[i] = stop.offset.animVal;
					i++;
				}

				colors[stops.Count] = colors[stops.Count - 1];

				//release stops 
				stops.Clear();
				stops = null;

				//assign colors and positions

				ColorBlend cb = new ColorBlend();
				cb.Colors = colors;
				cb.Positions = positions;
				
				// Replaces the placeholder white-to-white colors given to the constructor.
				linearbrush.InterpolationColors = cb;
				// Uses the transforms of linear, which after an href is the referenced gradient.
				ApplyBrushTransforms(linearbrush, linear);

				svgrect = null;
				return linearbrush;

			}
			else if (xmlnode.LocalName == "radialGradient")
			{
				// Stops come from this gradient first. An href target, with '#' removed, supplies
				// geometry (only if it is radial), units and its stops if it has any. This
				// gradient's own non-null attributes then override those values.
				CSVGRadialGradientElement radial = xmlnode as CSVGRadialGradientElement;
				CSVGGradientElement gradient = null;
					
				ISvgQuickStylable quickStyle = radial as ISvgQuickStylable;
				object o = quickStyle.GetProperty(cssPropertyType.CSS_PROPERTY_COLOR);
				if (o != null)
				{
					CSVGStylableObject.runtimeCurrentColor = (Color)o;
				}

				float cx = 0;
				float cy = 0;
				float fx = 0;
				float fy = 0;
				float r = 0;
				// Left unknown, the units are treated like objectBoundingBox in the switch below.
				SVGUnitTypes gradientUnits = SVGUnitTypes.SVG_UNIT_TYPE_UNKNOWN;
				System.Collections.ArrayList stopList = new System.Collections.ArrayList();

				foreach (XmlNode node in radial.ChildNodes)
				{
					if (node.Name == "stop")
						stopList.Add(node);
				}

				if (radial.href.animVal.Length != 0)
				{
					string href = radial.href.animVal.Replace("#", "");
					gradient = radial.OwnerDocument.GetElementById(href) as CSVGGradientElement;
					if (gradient == null)
						return null;

					CSVGRadialGradientElement ra = gradient as CSVGRadialGradientElement;
					if (ra != null)
					{
						if (ra.cx != null)
							cx = ra.cx.animVal.value;

						if (ra.cy != null)
							cy = ra.cy.animVal.value;

						if (ra.fx != null)
							fx = ra.fx.animVal.value;

						if (ra.fy != null)
							fy = ra.fy.animVal.value;

						if (ra.r != null)
							r = ra.r.animVal.value;

					}

					if ((SVGUnitTypes)gradient.gradientUnits.animVal != SVGUnitTypes.SVG_UNIT_TYPE_UNKNOWN)
					{
						gradientUnits = (SVGUnitTypes)gradient.gradientUnits.animVal;
					}

					ArrayList tmpStops = new ArrayList();
					foreach (XmlNode node in gradient.ChildNodes)
					{
						if (node.Name == "stop")
							tmpStops.Add(node);
					}

					if (tmpStops.Count > 0)
					{
						// The referenced stops win only when there are any; otherwise the
						// element's own stops stay.
						stopList = tmpStops;
					}

					//update quicyStyle
					quickStyle = gradient;
					o = quickStyle.GetProperty(cssPropertyType.CSS_PROPERTY_COLOR);
					if (o != null)
					{
						CSVGStylableObject.runtimeCurrentColor = (Color)o;
					}
					
				}

				// The element's own attributes are applied after the referenced ones, so they take
				// precedence.
				if (radial.cx != null)
					cx = radial.cx.animVal.value;

				if (radial.cy != null)
					cy = radial.cy.animVal.value;

				if (radial.fx != null)
					fx = radial.fx.animVal.value;

				if (radial.fy != null)
					fy = radial.fy.animVal.value;

				if (radial.r != null)
					r = radial.r.animVal.value;

				if ((SVGUnitTypes)radial.gradientUnits.animVal != SVGUnitTypes.SVG_UNIT_TYPE_UNKNOWN)
				{
					gradientUnits = (SVGUnitTypes)radial.gradientUnits.animVal;
				}

				// A zero or missing radius becomes 1, which in bounding-box units spans the whole
				// box.
				if (r == 0)
					r = 1;
			
				float gcx = cx;
				float gcy = cy;
				float gfx = fx;
				float gfy = fy;
				float gr = r;
				float gry = r;

				ISvgRect sheperd = ((element as ISvgLocatable).getBBox());

				// In bounding-box units the values are fractions of the shape's box. For box
				// (10,20,100,50) with cx=cy=r=0.5, gcx=60, gcy=45, gr=50 and gry=25, giving the
				// ellipse (10,20,100,50). userSpaceOnUse values are used unchanged as a circle.
				switch (gradientUnits)
				{
					case SVGUnitTypes.SVG_UNIT_TYPE_UNKNOWN:
					case SVGUnitTypes.SVG_UNIT_TYPE_OBJECTBOUNDINGBOX:
					{
						gcx = sheperd.x + cx * sheperd.width;
						gcy = sheperd.y + cy * sheperd.height;

						gfx = sheperd.x + fx * sheperd.width;
						gfy = sheperd.y + fy * sheperd.height;

						gr = r * sheperd.width;
						gry = r * sheperd.height;
					}
					break;
				}

				//create a brush
				_gradientPath.Reset();
				_gradientPath.AddEllipse((float)(gcx - gr), (float)(gcy - gry), (float)(2.0f * gr), (float)(2.0f * gry));
				PathGradientBrush pgbrush = new PathGradientBrush(_gradientPath);
				// The brush's center point is the focal point, so fx/fy set where the inner color
				// sits.
				pgbrush.CenterPoint = new PointF(gfx, gfy);

				Color[] surround = null;
				float[] positions = null;
				
				// PathGradientBrush blend positions run from the boundary (0) to the center (1),
				// while SVG offsets run from center to edge. Reversing both arrays and taking 1 -
				// p converts them: offsets 0, 0.6, 1 become 1, 0.6, 0 and then 0, 0.4, 1.
				GetColorsAndPositions(stopList, ref positions, ref surround);
				Array.Reverse(surround);
				Array.Reverse(positions);
					
				for (int l = 0; l < positions.Length; l++)
				{
					positions[l] = 1.0f - positions[l];
				}


				ColorBlend cb = new ColorBlend();
				cb.Colors = surround;
				cb.Positions = positions;
				
				pgbrush.InterpolationColors = cb;
				// Only the element's own transform list is applied, not the referenced gradient's.
				ApplyBrushTransforms(pgbrush, radial);
				
				//release 
				cb = null;
				surround = null;
				stopList.Clear();
				stopList = null;

				return pgbrush;
			}

			else if (xmlnode.LocalName == "pattern")
			{
				// Pattern x and y are truncated to whole pixels. Width and height are absolute or
				// a percentage of the shape's bounding box; "50%" with a box width of 200 gives
				// 100. An href pattern's non-null attributes override these, and that pattern's
				// content is drawn instead.
				CSVGPatternElement pat = xmlnode as CSVGPatternElement;
				CSVGPatternElement pat2 = null;
				
				int ptx = 0;
				int pty = 0;
				int ptw = 0;
				int pth = 0;

				if (pat.x != null)
					ptx = (int)pat.x.animVal.value;
				if (pat.y != null)
					pty = (int)pat.y.animVal.value;

				ISvgLocatable element2 = (element as ISvgLocatable);

				if (pat.width != null)
				{
					if (pat.width.animVal.unitType != SVGLengthType.SVG_LENGTHTYPE_PERCENTAGE)
					{
						ptw = (int)pat.width.animVal.value;
					}
					else
					{
						string width = pat.width.animVal.valueAsString.Replace("%", "");
						ptw = (int)(element2.getBBox().width * (Convert.ToSingle(width, System.Globalization.CultureInfo.InvariantCulture)/100));
					}
				}
				
				if (pat.height != null)
				{
					if (pat.height.animVal.unitType != SVGLengthType.SVG_LENGTHTYPE_PERCENTAGE)
					{
						pth = (int)pat.height.animVal.value;
					}
					else
					{
						string height = pat.height.animVal.valueAsString.Replace("%", "");
						pth = (int)(element2.getBBox().height * (Convert.ToSingle(height, System.Globalization.CultureInfo.InvariantCulture)/100));
					}
				}
				
				if (pat.href.animVal.Length != 0) 
				{
					string href = pat.href.animVal.Replace("#", "");
					pat2 = pat.OwnerDocument.GetElementById(href) as CSVGPatternElement;
					if (pat2 == null)
						return null;
					if (pat2.x != null)
						ptx = (int)pat2.x.animVal.value;
					if (pat2.y != null)
					    pty = (int)pat2.y.animVal.value;
									
					if (pat2.width != null)
					{
						if (pat2.width.animVal.unitType != SVGLengthType.SVG_LENGTHTYPE_PERCENTAGE)
						{
							ptw = (int)pat2.width.animVal.value;
						}
						else
						{
							string width = pat2.width.animVal.valueAsString.Replace("%", "");
							ptw = (int)(element2.getBBox().width * (Convert.ToSingle(width, System.Globalization.CultureInfo.InvariantCulture)/100));
						}
					}
									
					if (pat2.height != null)
					{
						if (pat2.height.animVal.unitType != SVGLengthType.SVG_LENGTHTYPE_PERCENTAGE)
						{
							pth = (int)pat2.height.animVal.value;
						}
						else
						{
							string height = pat2.height.animVal.valueAsString.Replace("%", "");
							pth = (int)(element2.getBBox().height * (Convert.ToSingle(height, System.Globalization.CultureInfo.InvariantCulture)/100)); 
						}
					}
				}

				// With all four values zero, the pattern's own viewBox provides them; without a
				// viewBox there is no brush.
				if ((ptw == 0) && (ptx == 0) && (pth == 0) && (pty == 0))
				{
					if (pat.viewBox == null)
						return null;
					ptx = (int)pat.viewBox.animVal.x;
					pty = (int)pat.viewBox.animVal.y;
					pth = (int)pat.viewBox.animVal.height;
					ptw = (int)pat.viewBox.animVal.width;
				}

				if ((ptw == 0) && (ptx == 0) && (pth == 0) && (pty == 0))
					return null;
				// The tile bitmap needs a positive size, so a zero or negative width or height
				// gives null.
				if ((ptw <= 0) || (pth <= 0))
					return null;
								
				Bitmap bm = new Bitmap(ptw, pth);
				Graphics g2 = Graphics.FromImage(bm);
				g2.Clear(Color.Transparent);
				// Scales uniformly by the smaller ratio so the whole viewBox fits the tile. A
				// 100×50 tile with a 200×200 viewBox gives sx = 0.5 and sy = 0.25, so 0.25 is
				// used.
				if ((pat.viewBox != null) && (pat.viewBox.animVal.width != 0) && (pat.viewBox.animVal.height != 0))
				{

					float sx = ptw / pat.viewBox.animVal.width;
						float sy = pth / pat.viewBox.animVal.height;
						if (sx < sy)
							g2.ScaleTransform(sx, sx);
						else
							g2.ScaleTransform(sy, sy);
				}

				// Renders the pattern content into the transparent tile bitmap.
				if (pat2 != null)
					Draw(pat2, g2);
				else
					Draw(pat, g2);
								
				ImageAttributes ia = new ImageAttributes();

				TextureBrush tb = new TextureBrush(bm);
				if (pat2 != null)
				{
					// The referenced pattern's transforms go in first and the pattern's own are
					// prepended after them, so the own transforms act first on points.
					ApplyBrushTransforms(tb, pat2);
				}
				
				ApplyBrushTransforms(tb, pat);
				if (((pat.translateX != 0) || (pat.translateY != 0)))
					tb.TranslateTransform(pat.translateX, pat.translateY);

				//release
				bm.Dispose();
				bm = null;
				g2.Dispose();
				g2 = null;
				ia.Dispose();
				ia = null;

				// The texture brush becomes the root's currentBrush. A previous non-solid brush is
				// disposed; a solid one is only dropped.
				if (((CSVGSVGElement)this.OwnerSVGElement).currentBrush != null)
				{
					if (!(((CSVGSVGElement)this.OwnerSVGElement).currentBrush is SolidBrush))
						((CSVGSVGElement)this.OwnerSVGElement).currentBrush.Dispose();
					((CSVGSVGElement)this.OwnerSVGElement).currentBrush = null;
				}
				((CSVGSVGElement)this.OwnerSVGElement).currentBrush = tb;
				return tb;
			}
			return null;

	}

		/// <summary>
		/// Fills both out arrays from the stop list. Positions are padded so they cover 0 to 1, and
		/// colors stay index-matched with them. An empty list gives a black-to-black blend over 0
		/// and 1.
		/// </summary>
		private void GetColorsAndPositions(System.Collections.ArrayList aStopList, ref float[] positions, ref Color[] colors)
		{
			ArrayList _tempcolors = GetColors(aStopList);
			ArrayList _temppositions = GetPositions(aStopList);
			if (_temppositions.Count > 0)
			{
				CorrectPositions(_temppositions , _tempcolors);
				colors = (Color[])_tempcolors.ToArray(typeof(Color));
				positions = (float[])_temppositions.ToArray(typeof(float));
			}
			else
			{
				colors = new Color[2];
				colors[0] = Color.Black;
				colors[1] = Color.Black;
				positions = new float[2];
				positions[0] = 0;
				positions[1] = 1;
			}
		}

		/// <summary>
		/// Returns one color per stop, in order. Stops that use currentColor keep CurrentColor
		/// unchanged; others take StopOpacity as alpha, truncated, so 0.5 gives 127.
		/// </summary>
		private ArrayList GetColors(ArrayList stops)
		{
			ArrayList ar = new ArrayList(stops.Count);
			for (int i = 0; i < stops.Count; i++)
			{
				ISvgQuickStylable style = stops[i] as ISvgQuickStylable;
				Color col;
				if (style.StopUsesCurrentColor)
				{
					col = style.CurrentColor;
				}
				else
				{
					col = System.Drawing.Color.FromArgb((int)(255*(style.StopOpacity )), style.StopColor);
				}
				ar.Add(col);
			}
			return ar;
		}

		/// <summary>
		/// Gets the relative positions inside the gradient stops.
		/// If a position is less than the largest value before, that value
		/// is used instead.
		/// </summary>
		/// <param name="stops">ArrayList containing XmlNode</param>
		/// <returns>Corrected positions.</returns>
		private ArrayList GetPositions(System.Collections.ArrayList stops)
		{
			ArrayList ar = new ArrayList(stops.Count);
			float last = 0;
			for (int i = 0; i < stops.Count; i++)
			{
				
				ISvgStopElemen stop = (ISvgStopElemen)stops[i];
				float p = (float)stop.offset.animVal;
				// Starting last at 0 also lifts a negative first offset to 0; offsets above 1 are
				// not clamped here.
				p = Math.Max(last,p);
				ar.Add(p);
				last = p;
			}
			return ar;
		}

		/// <summary>
		/// Edits both lists in place and expects them to be the same length. If the first position
		/// is above 0, a 0 is inserted with the first color repeated. If the last is below 1, a 1
		/// is appended with the last color repeated. Positions 0.2, 0.8 with colors c0, c1 become
		/// 0, 0.2, 0.8, 1 with c0, c0, c1, c1.
		/// </summary>
		private void CorrectPositions(ArrayList positions, ArrayList colors)
		{
			if (positions.Count > 0)
			{
				float first = (float)positions[0];
				if (first > 0)
				{
					positions.Insert(0,0f);
					colors.Insert(0, colors[0]);
				}
			
				float last =(float)positions[positions.Count-1];
				if (last < 1)
				{
					positions.Add(1f);
					colors.Add(colors[colors.Count-1]);
				}
			}
		}
		
		#region SupportsMouseEvents Interface
		public event MouseClickEventHandler MouseClick;
		public event MouseDoubleClickEventHandler MouseDoubleClick;
		public event MouseDownEventHandler MouseDown;
		public event MouseMoveEventHandler MouseMove;
		public event MouseOutEventHandler MouseOut;
		public event MouseOverEventHandler MouseOver;
		public event MouseUpEventHandler MouseUp;

		/// <summary>
		/// Raises the .NET click handlers, then the click string event, then the activate string
		/// event.
		/// </summary>
		internal void FireMouseClick(MouseEventArgsF evtArgs)
		{
			if (MouseClick != null)
				MouseClick(this,evtArgs);

			FireStringEvent(this, this._clickEvent);
			FireStringEvent(this, this._activateEvent);
		}

		/// <summary>
		/// A double click raises only the activate string event after the handlers.
		/// </summary>
		internal void FireMouseDoubleClick(MouseEventArgsF evtArgs)
		{
			if(MouseDoubleClick != null)
				MouseDoubleClick(this,evtArgs);
			
			// fire the DOM2 event
			FireStringEvent(this, this._activateEvent);
		}

		internal void FireMouseDown(MouseEventArgsF evtArgs)
		{
			if(MouseDown != null)
				MouseDown(this,evtArgs);

			// fire the DOM2 event
			FireStringEvent(this, this._mousedownEvent);
		}

		internal void FireMouseMove(MouseEventArgsF evtArgs)
		{
			if(MouseMove != null)
				MouseMove(this,evtArgs);

			// fire the DOM2 event
			FireStringEvent(this, this._mousemoveEvent);
		}

		/// <summary>
		/// Fires the out and focusout string events, then passes the same arguments to the parent
		/// when it is a group element.
		/// </summary>
		internal void FireMouseOut(MouseEventArgsF evtArgs)
		{
			if(MouseOut != null)
				MouseOut(this,evtArgs);

			// fire the DOM2 event
			FireStringEvent(this, this._mouseoutEvent);
			FireStringEvent(this, this._focusoutEvent);

			// see if this is part of a group/link - and fire the message as well
			CSVGGElement gElement = ParentNode as CSVGGElement;
			if (gElement!=null)
				gElement.FireMouseOut(evtArgs);
		}

		/// <summary>
		/// Mirrors FireMouseOut with the over and focusin events, also forwarding to a parent
		/// group.
		/// </summary>
		internal void FireMouseOver(MouseEventArgsF evtArgs)
		{
			if(MouseOver != null)
				MouseOver(this,evtArgs);

			// fire the DOM2 event
			FireStringEvent(this, this._mouseoverEvent);
			FireStringEvent(this, this._focusinEvent);

			// see if this is part of a group/link - and fire the message as well
			CSVGGElement gElement = ParentNode as CSVGGElement;
			if (gElement!=null)
				gElement.FireMouseOver(evtArgs);
		}

		internal void FireMouseUp(MouseEventArgsF evtArgs)
		{
			if(MouseUp != null)
				MouseUp(this,evtArgs);

			// fire the DOM2 event
			FireStringEvent(this, this._mouseupEvent);
		}

		#endregion

		#region CSVGVisibleShape Member Functions, etc

		/// <summary>
		/// Hidden elements get no brush. Gradients and patterns are delegated to
		/// CreateSpecialBrush. Otherwise the fill color (or runtimeCurrentColor) becomes a
		/// SolidBrush, and Empty or Transparent gives null. The new brush replaces the root's
		/// currentBrush, so a brush from an earlier call is not to be kept.
		/// </summary>
		public Brush GetBrush(System.Xml.XmlElement element)
		{
			Color fillColor;
			ISvgQuickStylable quickStyle = element as ISvgQuickStylable;

			if(quickStyle.Visibility == objectVisibilityType.VISIBILITY_HIDDEN)
				return null;

			if (quickStyle.UseSpecialBrush)
			{
				return CreateSpecialBrush(quickStyle.SpecialBrushID, element);
			}

			if (quickStyle.FillUsesCurrentColor)
			{
				fillColor = CSVGStylableObject.runtimeCurrentColor;
			}
			else
			{
				fillColor = quickStyle.Fill;
			}

			if(fillColor==System.Drawing.Color.Empty || fillColor==System.Drawing.Color.Transparent)
				return null;

			SolidBrush tempBrush;
			tempBrush = ((CSVGSVGElement)this.OwnerSVGElement).currentBrush as SolidBrush;
			if (tempBrush == null)
			{
				tempBrush = new SolidBrush(System.Drawing.Color.Black);
			}

			float fillOpacity = quickStyle.FillOpacity;
			float opacity = quickStyle.Opacity;

			// FillOpacity wins unless it is NaN; with fill-opacity NaN and opacity 0.5 the alpha
			// is (int)(255*0.5) = 127.
			if (!Single.IsNaN(fillOpacity))
				opacity = fillOpacity;

			tempBrush = new SolidBrush(System.Drawing.Color.FromArgb((int)(255*opacity), fillColor));
			if (((CSVGSVGElement)this.OwnerSVGElement).currentBrush != null)
			{
				if (!(((CSVGSVGElement)this.OwnerSVGElement).currentBrush is SolidBrush))
					((CSVGSVGElement)this.OwnerSVGElement).currentBrush.Dispose();
				((CSVGSVGElement)this.OwnerSVGElement).currentBrush = null;
			}
			((CSVGSVGElement)this.OwnerSVGElement).currentBrush = tempBrush;

			return ((CSVGSVGElement)this.OwnerSVGElement).currentBrush;
		}

		/// <summary>
		/// A cursor found on any ancestor shape wins over this shape's own cursor value. Otherwise
		/// the element's Cursor keyword is mapped to a Windows Forms cursor, and unknown keywords
		/// give null.
		/// </summary>
		virtual internal System.Windows.Forms.Cursor GetCursor() 
		{
			System.Windows.Forms.Cursor cursor = null;

			// see if I have one (and return it - otherwise ask my parent)
			CSVGVisibleShape vParent = ParentNode as CSVGVisibleShape;
			if (vParent!=null)
				cursor = vParent.GetCursor();

			if (cursor!=null)
				return cursor;

			switch (this.Cursor) 
			{
				case "text": return System.Windows.Forms.Cursors.IBeam;
				case "arrow": return System.Windows.Forms.Cursors.Arrow;
				case "default": return System.Windows.Forms.Cursors.Default;
				case "crosshair": return System.Windows.Forms.Cursors.Cross;
				case "pointer": return System.Windows.Forms.Cursors.Hand;
				case "move": return System.Windows.Forms.Cursors.SizeAll;
				case "wait": return System.Windows.Forms.Cursors.WaitCursor;
				case "help": return System.Windows.Forms.Cursors.Help;
				case "n-resize": return System.Windows.Forms.Cursors.SizeNS;
				case "s-resize": return System.Windows.Forms.Cursors.SizeNS;
				case "e-resize": return System.Windows.Forms.Cursors.SizeWE;
				case "w-resize": return System.Windows.Forms.Cursors.SizeWE;
				case "se-resize": return System.Windows.Forms.Cursors.SizeNWSE;
				case "nw-resize": return System.Windows.Forms.Cursors.SizeNWSE;
				case "sw-resize": return System.Windows.Forms.Cursors.SizeNESW;
				case "ne-resize": return System.Windows.Forms.Cursors.SizeNESW;
			}

			return null;
		}

		/// <summary>
		/// Builds the stroke pen for the element and stores it as the root's currentPen, disposing
		/// the previous one. Returns null when the element is hidden, the stroke color is Empty or
		/// Transparent, or the width is zero. A gradient or pattern stroke builds a pen from that
		/// brush, and falls back to the solid stroke when the brush is null.
		/// </summary>
		public Pen GetPen(System.Xml.XmlElement element)
		{
			Color strokeColor;
			ISvgQuickStylable quickStyle = element as ISvgQuickStylable;

			if(quickStyle.Visibility == objectVisibilityType.VISIBILITY_HIDDEN)
				return null;
			if (quickStyle.UseSpecialPen)
			{
				Brush penBrush = CreateSpecialBrush(quickStyle.SpecialPenID, element);
				if (penBrush != null)
				{
					Pen a = new Pen(penBrush,quickStyle.StrokeWidth);
					// The brush is released once the pen is built from it, unless it is the brush
					// now held as the root's currentBrush, which is what the pattern branch
					// stores.
					if (penBrush != ((CSVGSVGElement)this.OwnerSVGElement).currentBrush)
						penBrush.Dispose();
					return a;
				}
			}

			if (quickStyle.StrokeUsesCurrentColor)
			{
				strokeColor = CSVGStylableObject.runtimeCurrentColor;
			}
			else
			{
				strokeColor = quickStyle.Stroke;
			}
			if(strokeColor==System.Drawing.Color.Empty || strokeColor==System.Drawing.Color.Transparent)
				return null;

			float strokeopacity = quickStyle.StrokeOpacity;

			float opacity = quickStyle.Opacity;

			// Same rule as fills: StrokeOpacity, unless NaN, replaces Opacity.
			if(!Single.IsNaN(strokeopacity)) 
				opacity = strokeopacity;


			System.Drawing.Pen tempPen;
			tempPen = ((CSVGSVGElement)this.OwnerSVGElement).currentPen;
			if (tempPen == null)
			{
				tempPen = new System.Drawing.Pen(System.Drawing.Color.Black);
			}

			// Replaces the root's pen; any pen returned by an earlier call is disposed below and
			// cannot be reused.
			tempPen = new System.Drawing.Pen(System.Drawing.Color.FromArgb((int)(255*opacity), strokeColor), quickStyle.StrokeWidth);
			if (((CSVGSVGElement)this.OwnerSVGElement).currentPen != null)
			{
				((CSVGSVGElement)this.OwnerSVGElement).currentPen.Dispose();
				((CSVGSVGElement)this.OwnerSVGElement).currentPen = null;
			}
			((CSVGSVGElement)this.OwnerSVGElement).currentPen = tempPen;

			// zero width strokes cause issues in gdi+ - so dump the thing and return early
			if (((CSVGSVGElement)this.OwnerSVGElement).currentPen.Width==0)
				return null;

			// Unknown join types fall back to Miter and unknown caps to NoAnchor.
			switch (quickStyle.StrokeLineJoinType) 
			{
				case strokeLineJoinType.STROKE_LINEJOIN_MITER: ((CSVGSVGElement)this.OwnerSVGElement).currentPen.LineJoin = System.Drawing.Drawing2D.LineJoin.Miter; break;
				case strokeLineJoinType.STROKE_LINEJOIN_ROUND: ((CSVGSVGElement)this.OwnerSVGElement).currentPen.LineJoin = System.Drawing.Drawing2D.LineJoin.Round; break;
				case strokeLineJoinType.STROKE_LINEJOIN_BEVEL: ((CSVGSVGElement)this.OwnerSVGElement).currentPen.LineJoin = System.Drawing.Drawing2D.LineJoin.Bevel; break;
				default: ((CSVGSVGElement)this.OwnerSVGElement).currentPen.LineJoin = System.Drawing.Drawing2D.LineJoin.Miter; break;
			}

			switch (quickStyle.StrokeLineCapType) 
			{
				case strokeLineCapType.STROKE_LINECAP_BUTT:
					((CSVGSVGElement)this.OwnerSVGElement).currentPen.StartCap = System.Drawing.Drawing2D.LineCap.Flat;
					((CSVGSVGElement)this.OwnerSVGElement).currentPen.EndCap = System.Drawing.Drawing2D.LineCap.Flat;
					break;
				case strokeLineCapType.STROKE_LINECAP_ROUND:
					((CSVGSVGElement)this.OwnerSVGElement).currentPen.StartCap = System.Drawing.Drawing2D.LineCap.Round;
					((CSVGSVGElement)this.OwnerSVGElement).currentPen.EndCap = System.Drawing.Drawing2D.LineCap.Round;
					break;
				case strokeLineCapType.STROKE_LINECAP_SQUARE:
					((CSVGSVGElement)this.OwnerSVGElement).currentPen.StartCap = System.Drawing.Drawing2D.LineCap.Square;
					((CSVGSVGElement)this.OwnerSVGElement).currentPen.EndCap = System.Drawing.Drawing2D.LineCap.Square;
					break;
				default:
					((CSVGSVGElement)this.OwnerSVGElement).currentPen.StartCap = System.Drawing.Drawing2D.LineCap.NoAnchor;
					((CSVGSVGElement)this.OwnerSVGElement).currentPen.EndCap = System.Drawing.Drawing2D.LineCap.NoAnchor;
					break;
			}

			((CSVGSVGElement)this.OwnerSVGElement).currentPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid;

			if (quickStyle.StrokeDashArray != null)
			{
				bool hacked = false;
				float[] dashArray = new float[quickStyle.StrokeDashArray.Length];
				for (int i = 0; i < quickStyle.StrokeDashArray.Length; i++)
				{
					// GDI+ dash lengths are multiples of the pen width, so SVG lengths are divided
					// by StrokeWidth: dasharray 10,5 at width 5 becomes 2,1.
					dashArray[i] = quickStyle.StrokeDashArray[i] / quickStyle.StrokeWidth;

					// this was causing an exception in GDI because of an 'invalid parameter' error
					// therefore, don't allow it...
					if (dashArray[i] == 0)
						hacked = true;
				}
				// If any entry is zero the pattern is not applied and the pen stays solid.
				if (!hacked)
					((SVGDOM.CSVGSVGElement)this.OwnerSVGElement).currentPen.DashPattern = dashArray;
				
			}
			else if(quickStyle.HasProperty(cssPropertyType.CSS_PROPERTY_STROKE_DASHARRAY))
			{
				((CSVGSVGElement)this.OwnerSVGElement).currentPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid;
			}
			((CSVGSVGElement)this.OwnerSVGElement).currentPen.DashOffset = quickStyle.StrokeDashOffset;
			((CSVGSVGElement)this.OwnerSVGElement).currentPen.MiterLimit = quickStyle.StrokeMiterLimit;


			return ((CSVGSVGElement)this.OwnerSVGElement).currentPen;
		}

		/// <summary>
		/// Like the other Internal handlers, returns this shape when the point hits it and null
		/// otherwise.
		/// </summary>
		virtual public XmlNode InternalMouseClick(System.Drawing.PointF pt, MouseEventArgsF evtArgs)
		{
			if (PointInElement(pt))
				return this;
			return null;
		}

		virtual public XmlNode InternalMouseDoubleClick(System.Drawing.PointF pt, MouseEventArgsF evtArgs)
		{
			if (PointInElement(pt))
				return this;
			return null;
		}

		virtual public XmlNode InternalMouseDown(System.Drawing.PointF pt, MouseEventArgsF evtArgs)
		{
			if (PointInElement(pt))
				return this;
			return null;
		}

		/// <summary>
		/// Besides the hit test, records this shape in the shared mouseoverElement.
		/// </summary>
		virtual public XmlNode InternalMouseMove(System.Drawing.PointF pt, MouseEventArgsF evtArgs)
		{
			if (PointInElement(pt) == false)
				return null;

			if (mouseoverElement != this)
				mouseoverElement = this;

			return this;
		}

		virtual public XmlNode InternalMouseOver(System.Drawing.PointF pt, MouseEventArgsF evtArgs)
		{

			if (PointInElement(pt))
				return this;
			return null;
		}

		virtual public XmlNode InternalMouseUp(System.Drawing.PointF pt, MouseEventArgsF evtArgs)
		{
			if (PointInElement(pt))
				return this;
			return null;
		}

		/// <summary>
		/// Loads the root's brush, pen, font, string format and style bits from the element's
		/// style, in that order. The font size is scaled by 0.97 and measured in pixels.
		/// currentStyle is the bitwise OR of the font style, weight and text-decoration values.
		/// </summary>
		protected void LoadDrawingTools(ISvgQuickStylable quickStyle)
		{

			((CSVGSVGElement)this.OwnerSVGElement).currentBrush = GetBrush(quickStyle as XmlElement);
			((CSVGSVGElement)this.OwnerSVGElement).currentPen = GetPen(quickStyle as XmlElement);

			((CSVGSVGElement)this.OwnerSVGElement).currentFont = new Font(quickStyle.FontFamily,quickStyle.FontSize * 0.97f,quickStyle.FontStyle,System.Drawing.GraphicsUnit.Pixel);
			((CSVGSVGElement)this.OwnerSVGElement).stringformat.Alignment = quickStyle.TextAnchor;
			((CSVGSVGElement)this.OwnerSVGElement).stringformat.LineAlignment = System.Drawing.StringAlignment.Near;
			((CSVGSVGElement)this.OwnerSVGElement).currentStyle = (int) quickStyle.FontStyle | (int) quickStyle.FontWeight | (int) quickStyle.TextDecoration;

			// this should only be set for vertically oriented text
			// otherwise the font fallback will fail
			if (quickStyle.GlyphOrientationVertical == null)
				((CSVGSVGElement)this.OwnerSVGElement).stringformat.FormatFlags = 0;
			else
				((CSVGSVGElement)this.OwnerSVGElement).stringformat.FormatFlags = System.Drawing.StringFormatFlags.DirectionVertical;
		}


		#endregion
		#endregion

		#region CSVGElement Member Functions
		/// <summary>
		/// An id attribute is registered in the document's id table only when it is non-empty and
		/// not already present, so the first element with a given id keeps it. Other attributes go
		/// to the base class. Any exception is kept in LastException and reported as
		/// SVGResult.Exception.
		/// </summary>
		internal override SVGResult LoadSVGElementFromXMLNode(string attrName, string attrValue)
		{

			try
			{
				
				switch (attrName)
				{
					case "id":
						_id = attrValue;

						if (_id.Length>0 && !((CSVGDocument)this.OwnerDocument).elementIdHashTable.ContainsKey(_id))
							((CSVGDocument)this.OwnerDocument).elementIdHashTable.Add(_id,this);

						break;
					default:
						return base.LoadSVGElementFromXMLNode(attrName, attrValue);

				}
			} 
			catch (Exception exp)
			{
				LastException = exp;
				return SVGResult.Exception;
			}
			return SVGResult.OK;
		}
		#endregion
		
		#region SVGDOM.Internal.SupportsMouseEvents Members

		/// <summary>
		/// Maps the point through TransformPoint, then tests it against the cached bounding box
		/// rather than the exact outline.
		/// </summary>
		virtual public bool PointInElement(System.Drawing.PointF pt) 
		{
			pt = TransformPoint(pt);
			return (_bbox.Contains(pt.X,pt.Y));
		}

		#endregion

		#region MouseEvent hack
		/// <summary>
		/// A PathGradientBrush paints only inside its own ellipse. For such a brush, the part of gp
		/// outside the gradient ellipse is filled with the first interpolation color, which after
		/// the reversal in CreateSpecialBrush is the outermost stop color. Other brushes are
		/// ignored. The clip is excluded around the ellipse and restored afterwards.
		/// </summary>
		protected void PreFillPathGradient(Brush brush, GraphicsPath gp, Graphics g)
		{
			PathGradientBrush pgbrush = brush as PathGradientBrush;
			if (pgbrush != null)
			{
				Region origclip = g.Clip;

				GraphicsPath gGrad = new GraphicsPath();
				gGrad = gp;
                
				Region rclip = GetRadialGradientRegion(gGrad.GetBounds());
				if (rclip == null)
					rclip = new Region(gGrad);
				g.SetClip(rclip ,CombineMode.Exclude);

				SolidBrush b = new SolidBrush(pgbrush.InterpolationColors.Colors[0]);
				g.FillPath(b, gGrad);

				g.Clip = origclip;

				//release
				rclip.Dispose();
				b.Dispose();
			}
		}

        /// <summary>
        /// Rebuilds the gradient ellipse from this shape's own radial gradient, scaled to the given
        /// bounds instead of the bounding box, and without following an href. Returns null when
        /// SpecialBrushID does not name a radial gradient. Bounds (10,20,100,50) with cx=cy=r=0.5
        /// give the ellipse (10,20,100,50).
        /// </summary>
        private Region GetRadialGradientRegion(RectangleF bounds)
		{
			ISvgQuickStylable quickStyle = this as ISvgQuickStylable;
			XmlElement xmlnode = this.OwnerDocument.GetElementById(quickStyle.SpecialBrushID) as XmlElement;

			CSVGRadialGradientElement radial = xmlnode as CSVGRadialGradientElement;
			if (radial == null)
				return null;


			float cx = 0;
			float cy = 0;
			float fx = 0;
			float fy = 0;
			float r = 0;
			SVGUnitTypes gradientUnits = SVGUnitTypes.SVG_UNIT_TYPE_UNKNOWN;
			if (radial.cx != null)
				cx = radial.cx.animVal.value;

			if (radial.cy != null)
				cy = radial.cy.animVal.value;

			if (radial.fx != null)
				fx = radial.fx.animVal.value;

			if (radial.fy != null)
				fy = radial.fy.animVal.value;

			if (radial.r != null)
				r = radial.r.animVal.value;

			if ((SVGUnitTypes)radial.gradientUnits.animVal != SVGUnitTypes.SVG_UNIT_TYPE_UNKNOWN)
			{
				gradientUnits = (SVGUnitTypes)radial.gradientUnits.animVal;
			}

			if (r == 0)
				r = 1;
			
			float gcx = cx;
			float gcy = cy;
			float gr = r;
			float gry = r;

			switch (gradientUnits)
			{
				case SVGUnitTypes.SVG_UNIT_TYPE_UNKNOWN:
				case SVGUnitTypes.SVG_UNIT_TYPE_OBJECTBOUNDINGBOX:
				{
					gcx = bounds.Left + cx * bounds.Width;
					gcy = bounds.Top + cy * bounds.Height;

					gr = r * bounds.Width;
					gry = r * bounds.Height;
				}
					break;
			}

			GraphicsPath pgbrush = new GraphicsPath();
			pgbrush.AddEllipse((float)(gcx - gr), (float)(gcy - gry), (float)(2.0f * gr), (float)(2.0f * gry));
			return new Region(pgbrush);
		}
		#endregion

		#region Properties
		/// <summary>
		/// Reads and writes the _BubbleEvents flag, which starts true.
		/// </summary>
		public bool BubbleEvents
		{
			get
			{
				return _BubbleEvents;
			}
			set
			{
				_BubbleEvents = value;
			}
		}
		#endregion
	}
}
