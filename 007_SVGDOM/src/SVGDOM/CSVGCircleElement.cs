/*
 * Represents an SVG circle whose cx, cy and r are animated lengths. Loading attributes parses the
 * base values, and attribute changes after loading parse the animated values. Drawing, hit
 * testing, the cached GraphicsPath and the bounding box all read the animated values. Each of them
 * treats the circle as an ellipse in the square from (cx-r, cy-r) with side 2r: cx=50, cy=40, r=10
 * gives the square (40, 30, 20, 20). Each change discards the cached path under mutexPointInElem
 * and recomputes the bounding box. Reset copies the base values back and resets the child
 * elements.
 */
using System;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.Xml;
using SVGDOM.Internal;

namespace SVGDOM
{
	internal class CSVGCircleElement :CSVGVisibleShape, ISvgCircleElement, SVGDOM.Extended.MouseEvents, ICachedPath
	{
		private ISvgAnimatedLength										_cx		= null;
		private ISvgAnimatedLength										_cy		= null;
		private ISvgAnimatedLength										_r		= null;
		/// <summary>
		/// Serializes the lazy build in AssembledPath against the discard in LoadValueOnNodeChange,
		/// so a path is never built from half-updated state while another thread disposes it.
		/// </summary>
		internal System.Threading.Mutex									mutexPointInElem;
		private System.Drawing.Drawing2D.GraphicsPath					_graphicspath = null;

		public CSVGCircleElement(string prefix, string localName, string namespaceURI, XmlDocument doc):base(prefix, localName, namespaceURI, doc)
		{
			mutexPointInElem											= new System.Threading.Mutex();

			// Each length is given its axis, and the radius has none because it belongs to neither
			// x nor y.
			_cx															= new CSVGAnimatedLength(_ownerSVGElement, SVGOrientation.SVG_ORIENTATION_X);
			_cy															= new CSVGAnimatedLength(_ownerSVGElement, SVGOrientation.SVG_ORIENTATION_Y);
			_r															= new CSVGAnimatedLength(_ownerSVGElement, SVGOrientation.SVG_ORIENTATION_UNKNOWN);
		}


		/// <summary>
		/// Built on first access from the current animated values and kept until Reset or a change
		/// to an attribute disposes it.
		/// </summary>
		public System.Drawing.Drawing2D.GraphicsPath AssembledPath
		{
			get 
			{
				// The lock covers only the null check and build, and the path object is returned
				// after the lock is released.
				mutexPointInElem.WaitOne();
				try
				{
					if (_graphicspath == null)
					{
						_graphicspath											= new GraphicsPath();
						_graphicspath.AddEllipse((float)(_cx.animVal.value-_r.animVal.value), (float)(_cy.animVal.value-_r.animVal.value),
							(float)(_r.animVal.value*2.0f), (float)(_r.animVal.value*2.0f));
					}
				}
				finally
				{
					mutexPointInElem.ReleaseMutex();
				}
				return _graphicspath;
			}

		}

		// invoked everytime an attribute is added to this object
		internal override SVGResult LoadSVGElementFromXMLNode(string attrName, string attrValue)
		{
			try
			{
				switch(attrName)
				{
					case "cx":
						_cx.baseVal.valueAsString					= attrValue;
						return SVGResult.OK;
					case "cy":
						_cy.baseVal.valueAsString					= attrValue;
						return SVGResult.OK;
					case "r":
						_r.baseVal.valueAsString					= attrValue;
						return SVGResult.OK;
					default:
						return base.LoadSVGElementFromXMLNode (attrName, attrValue);
				}
			}
			catch(Exception ex)
			{
				LastException											= ex;
				return SVGResult.Exception;
			}
		}

		internal override bool LoadValueOnNodeChange(string attributeName, string attributeValue)
		{
			// The base class handles shared attributes first, and every change then falls through
			// to the cache discard and bounding-box update below.
			base.LoadValueOnNodeChange(attributeName, attributeValue);
			switch(attributeName)
			{
				case "cx":
					// Parsed as a length, like the loaded value, so units and percentages are taken.
					_cx.animVal.valueAsString								= attributeValue;
					break;
				case "cy":
					_cy.animVal.valueAsString								= attributeValue;
					break;
				case "r":
					_r.animVal.valueAsString								= attributeValue;
					break;
			}
			// The cached path is discarded for any attribute name, even one that does not affect
			// geometry, so the next AssembledPath read rebuilds it.
			mutexPointInElem.WaitOne();
			try
			{
				if(_graphicspath != null)
				{
					_graphicspath.Dispose();
					_graphicspath										= null;
				}
			}
			finally
			{
				mutexPointInElem.ReleaseMutex();
			}
			SetBoundingBox();
			return true;
		}

		internal override void OnDraw(System.Drawing.Graphics g)
		{
			// A hidden element returns before any transform is applied, so its children are not
			// drawn either.
			if(Display == objectVisibilityType.VISIBILITY_HIDDEN)
				return;
			if(Visibility == objectVisibilityType.VISIBILITY_HIDDEN)
				return;

			// The returned state is restored at the end, after the children, fill and stroke have
			// all been drawn in the transformed space.
			System.Drawing.Drawing2D.GraphicsState			graphicsState		= ApplyTransforms(this, g);

			// check to see if we have any child nodes, if so, draw those guys, if there are shape nodes they will set the brush and pen for this object
			if(HasChildNodes==true)
			{
				// The children are drawn first, before this element's brush and pen are looked up.
				Draw(this, g);
			}
			System.Drawing.Brush				brush				= this.GetBrush(this);
			if(brush!=null)
			{
				// fill as necessary
				g.FillEllipse(brush, (float)(_cx.animVal.value-_r.animVal.value), (float)(_cy.animVal.value-_r.animVal.value), (float)(_r.animVal.value*2.0f),
					(float)(_r.animVal.value*2.0f));
			}
			System.Drawing.Pen					pen					= GetPen(this);
			if(pen != null)
			{
				// stroke as necessary
				g.DrawEllipse(pen, (float)(_cx.animVal.value-_r.animVal.value), (float)(_cy.animVal.value-_r.animVal.value), (float)(_r.animVal.value*2.0f),
					(float)(_r.animVal.value*2.0f));
			}

			// restore the transformation matrix if any
			try
			{
                if (graphicsState != null)
                    g.Restore(graphicsState);
			}
			catch(Exception eX)
			{
				eX.ToString();
			}

		}

		public override bool PointInElement(System.Drawing.PointF pt)
		{
			// The point is first mapped by the element's transform. Then the Euclidean distance is
			// compared to r: with cx=50, cy=40 and a point (53, 44), dx²=9 and dy²=16, so the
			// distance is 5 and a radius of 10 counts as a hit. A point exactly on the edge
			// returns false.
			pt										= TransformPoint(pt);
			float								dx										= pt.X-_cx.animVal.value;
			float								dy										= pt.Y-_cy.animVal.value;
			dx											*= dx;
			dy											*= dy;
			return System.Math.Sqrt(dx+dy)<_r.animVal.value;
		}

		internal override void Reset()
		{
			base.Reset ();
			// Only the numeric values are copied, which undoes any animated change made through
			// valueAsString.
			_cx.animVal.value							= _cx.baseVal.value;
			_cy.animVal.value							= _cy.baseVal.value;
			_r.animVal.value							= _r.baseVal.value;
			// Dispose of any assembled paths
			if(_graphicspath != null)
			{
				_graphicspath.Dispose();
				_graphicspath							= null;
			}
			SetBoundingBox();
			// Reset all the child nodes
			foreach(System.Xml.XmlNode node in ChildNodes)
			{
				CSVGElement	element						= node as CSVGElement;
				if(element != null)
					element.Reset();
			}
		}

		private void SetBoundingBox()
		{
			// Each length is checked for null before it is used, and the box is left unchanged
			// when any of them is missing.
			if (_cx!=null && _cy!=null && _r!=null)
			{
				_bbox.X=_cx.animVal.value-_r.animVal.value;
				_bbox.Y=_cy.animVal.value-_r.animVal.value;
				_bbox.Width=_r.animVal.value*2.0f;
				_bbox.Height=_r.animVal.value*2.0f;
			}
		}

		#region Properties
		public ISvgAnimatedLength cx
		{
			get{return _cx;}
		}

		public ISvgAnimatedLength cy
		{
			get{return _cy;}
		}

		public ISvgAnimatedLength r
		{
			get{return _r;}
		}
		#endregion
	}
}
