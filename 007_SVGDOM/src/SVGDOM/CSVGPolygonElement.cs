using System;
using System.Xml;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Collections.Specialized;
using SVGDOM.Extended;

namespace SVGDOM
{
	internal class CSVGPolygonElement : CSVGVisibleShape, ISvgPolygonElement, ISvgElement, DOM.IXmlElement, Internal.ICachedPath
	{
		/// <summary>
		/// Loading the attribute makes this share one array with _points, and Reset makes them share
		/// again; a replaceItem on either list then shows in both.
		/// </summary>
		private CSVGPointList _animatedPoints;
		private GraphicsPath _graphicsPathForHitTest;
		public CSVGPointList _points;
		/// <summary>
		/// Guards the lazy build of _graphicspath.
		/// </summary>
		internal System.Threading.Mutex mutexPointInElem;
		public CSVGPolygonElement(string prefix, string localName, string namespaceURI, XmlDocument doc)
			: base(prefix, localName, namespaceURI, doc)
		{
			mutexPointInElem = new System.Threading.Mutex();
			_animatedPoints = new CSVGPointList();
			_points = new CSVGPointList();
		}

		private GraphicsPath _graphicspath;

		public GraphicsPath AssembledPath
		{
			get
			{
			
				// The path is built only once; Reset or a points change disposes it so the next read
				// rebuilds it from the current animated points.
				mutexPointInElem.WaitOne();
				try
				{
					if (_graphicspath == null)
					{
						_graphicspath = new GraphicsPath();
						CSVGPointList poly = (animatedPoints as CSVGPointList);
						// An empty point list yields an empty path, because
						// GraphicsPath.AddPolygon needs at least three points.
						if (poly.numberOfItems > 0) 
						{
							_graphicspath.AddPolygon(poly.points);
						}
					}
				}
				finally
				{
					mutexPointInElem.ReleaseMutex();
				}
				// The path is handed out after the mutex is released, so it is not protected while
				// a caller uses it.
				return _graphicspath;
			}
		}

		private void LoadPointValues(string stringValues) 
		{
			_graphicsPathForHitTest = new GraphicsPath();
			StringCollection stl = CSVGParse.StringListFromString(stringValues);
			// An odd trailing value is dropped; for example "0 0 10 0 10" gives 2 points.
			PointF[] p2 = new PointF[stl.Count/2];
			_animatedPoints.clear();
			int dest = 0;
			// Moves in steps of two, since the i++ inside the body adds to the loop's own
			// increment.
			for (int i=0; i < stl.Count-1; i++) 
			{
				float p1 = Convert.ToSingle( stl[i], System.Globalization.CultureInfo.InvariantCulture );
				float p3 = Convert.ToSingle( stl[i+1], System.Globalization.CultureInfo.InvariantCulture );
				p2[dest].X = p1;
				p2[dest].Y = p3;
				i++;
				dest++;
			}
			// With fewer than three points AddPolygon throws, and the caller records that as an
			// exception.
			_graphicsPathForHitTest.AddPolygon(p2);
			// The bounding box follows the untransformed point coordinates.
			_bbox = _graphicsPathForHitTest.GetBounds();			
			// Only the animated list is filled here; a points change after the load leaves the base
			// list for Reset.
			_animatedPoints.points = p2;		
		}		

		internal override SVGResult LoadSVGElementFromXMLNode(string attrName, string attrValue)
		{
			try 
			{
				if (attrName == "points") 
				{
					_points.clear();
					LoadPointValues(attrValue);
					// The base list is given the same array instance.
					_points.points = _animatedPoints.points;
				}
				else 
				{
					return base.LoadSVGElementFromXMLNode(attrName, attrValue);
				}
			}
			catch (Exception e) 
			{
				LastException = e;
				return SVGResult.Exception;
			}
			return SVGResult.OK;
		} // internal override SVGResult LoadSVGElementFromXMLNode(string attrName, string attrValue)



		internal override bool LoadValueOnNodeChange(string attributeName, string attributeValue)
		{
			base.LoadValueOnNodeChange(attributeName, attributeValue);
			string name = attributeName;
			if (name != null) 
			{
				if (name == "points") 
				{
					LoadPointValues(attributeValue);
					if (_graphicspath != null)
					{
						_graphicspath.Dispose();
						_graphicspath = null;
					}
				}
			}
			return true;
		}// internal override bool LoadValueOnNodeChange(string attributeName, string attributeValue)


		internal override void OnDraw(Graphics g)
		{
			// Hidden through either Display or Visibility draws nothing, children included.
			if (Display != objectVisibilityType.VISIBILITY_HIDDEN && Visibility != objectVisibilityType.VISIBILITY_HIDDEN)
			{
				GraphicsState grst = ApplyTransforms(this, g);
				if (HasChildNodes)
					Draw(this, g);
				CSVGPointList poly = (animatedPoints as CSVGPointList);
				if (poly.numberOfItems > 0) 
				{
					Pen p = GetPen(this);
					Brush b = GetBrush(this);
					if (b != null)
						g.FillPolygon(b, poly.points);
					if (p != null)
						g.DrawPolygon(p, poly.points);
				}
				// Restores the graphics state saved by ApplyTransforms, so later siblings are not
				// drawn with this element's transform.
				if (grst != null)
					g.Restore(grst);
			}
		} // internal override void OnDraw(Graphics g)


		public override bool PointInElement(PointF pt)
		{
			// Before any points have been loaded, every hit test returns false.
			if (_graphicsPathForHitTest != null) 
			{
				// The point is converted into the element's coordinate space, because the hit-test
				// path holds untransformed coordinates.
				pt = TransformPoint(pt);
				return _graphicsPathForHitTest.IsVisible(pt);
			}
			return false;
		} // public override bool PointInElement(PointF pt)

		internal override void Reset()
		{
			base.Reset();
			// The arrays are shared again, not copied.
			_animatedPoints.points = _points.points;
			if (_graphicspath != null) 
			{
				// Disposed and cleared so AssembledPath rebuilds from the restored points. This
				// step does not take mutexPointInElem.
				_graphicspath.Dispose();
				_graphicspath = null;
			}
			foreach (System.Xml.XmlNode svgNode in ChildNodes)
			{
				CSVGElement svgElement = svgNode as CSVGElement;
				if (svgElement != null) 
				{
					svgElement.Reset();
				}
			}
		}

				
		
		public ISvgPointList animatedPoints
		{
			get { return  _animatedPoints; }
		}


		public ISvgPointList points
		{
			get { return _points; }
		}
	

		#region IXmlElement Members

		bool DOM.IXmlElement.IsEmpty
		{
			get
			{
				return IsEmpty;
			}
			set
			{
				IsEmpty = value;
			}
		}

		#endregion
	}
}
