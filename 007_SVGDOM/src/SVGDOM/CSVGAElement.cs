/*
 * Implements an SVG link element that shows a hand cursor and passes mouse events to its child
 * nodes that handle mouse events. On a click that hits a child, an href not starting with '#'
 * makes the owner document change to that reference. An href starting with '#' instead looks up
 * the element, begins it if it is an animation element, and copies a bounding rectangle into the
 * owner svg element's viewBox. The href is read from either "href" or "xlink:href", and Reset
 * restores its animated value from the base value after resetting the children.
 */
using System;
using System.Xml;
using System.Drawing;
using System.Windows.Forms;
using DOM;
using System.Drawing.Drawing2D;
using SVGDOM.Internal;


namespace SVGDOM
{
	internal class CSVGAElement : CSVGVisibleShape, ISvgAElement
	{	
		/// <summary>
		/// Link storage: baseVal is set while parsing attributes, animVal drives navigation on
		/// click and is copied back from baseVal on Reset.
		/// </summary>
		CSVGAnimatedString _href;

		public CSVGAElement(string prefix, string localName, string namespaceURI, XmlDocument doc) 
			: base(prefix, localName, namespaceURI, doc)
		{
			_href = new CSVGAnimatedString();
		}

		internal override Cursor GetCursor()
		{
			return Cursors.Hand;
		}

		
		/// <summary>
		/// Every child is tested even after a hit, so the result is the last child in child order
		/// that returns a node, and the navigation block runs once for each child that reports a
		/// hit.
		/// </summary>
		public override XmlNode InternalMouseClick(PointF pt, MouseEventArgsF evtArgs)
		{
			XmlNode res = null;

			foreach (XmlNode nd in this.ChildNodes) {
				SupportsMouseEvents visibleShape = nd as SupportsMouseEvents;
				if (visibleShape != null)
				{					
					XmlNode n = visibleShape.InternalMouseClick(pt, evtArgs);
					if (n != null) 
					{
						res = n;

						//navigate to this._href or a underlying svg document
						if (this.href.animVal.Length > 0 && this.href.animVal[0] != '#')
						{
							((CSVGDocument)OwnerDocument).ChangeDocument(res, this.href.animVal);
						}

						//or just navigate to element
						else if (this.href.animVal.Length>0 && this.href.animVal[0] == '#')
						{
							// The lookup is passed the whole animVal, including its leading '#'.
							XmlNode nav = OwnerDocument.GetElementById(this.href.animVal);

							//begin animation for this element
							CSVGAnimationElement nAnim = nav as CSVGAnimationElement;
							if (nAnim != null)
							{
								nAnim.beginElement();
							}

                            ISvgRect bbRect = null;
                            CSVGLocatableObject locObj = null;

							//modify viewport
							ISvgViewElement view = nav as ISvgViewElement;
							if (view != null)
							{
								bbRect = view.viewBox.animVal;
								// A view whose viewBox is zero in both width and height falls back
								// to its first viewTarget id. For example, viewBox 0,0,0,0 with
								// viewTarget "box1" uses box1's bounding box.
								if ((bbRect.width == 0.0f && bbRect.height == 0.0f) 
									&& view.viewTarget != null
									&& view.viewTarget.getItem(0).Length > 0)
								{
									XmlNode viewTargetNode = OwnerDocument.GetElementById(view.viewTarget.getItem(0));
									locObj = viewTargetNode as CSVGLocatableObject;
								}
							}

							// When no view target resolved and the navigated element is itself
							// locatable, its bounding box replaces any viewBox read above.
							if (locObj == null)
								locObj = nav as CSVGLocatableObject;
							if (locObj != null)
								bbRect = locObj.getBBox();
							
							if (bbRect != null)
							{
								// Fields are copied one by one into the existing animated viewBox
								// rather than replacing the rectangle object.
								OwnerSVGElement.viewBox.animVal.x		= bbRect.x;
								OwnerSVGElement.viewBox.animVal.y		= bbRect.y;
								OwnerSVGElement.viewBox.animVal.width	= bbRect.width;
								OwnerSVGElement.viewBox.animVal.height	= bbRect.height;
							}
						}
					}					
				}
			}	
			return res;
		}

		/// <summary>
		/// Same pattern as the other mouse handlers: the result is null when there are no children
		/// or none reports a hit.
		/// </summary>
		public override XmlNode InternalMouseDown(PointF pt, MouseEventArgsF evtArgs)
		{
			XmlNode res = null;

			foreach (XmlNode nd in this.ChildNodes) 
			{
				SupportsMouseEvents visibleShape = nd as SupportsMouseEvents;
				if (visibleShape != null)
				{
					XmlNode n = visibleShape.InternalMouseDown(pt, evtArgs);
					if (n != null)
					{
						res = n;
					}
				}
			}
			return res;
		}

		public override XmlNode InternalMouseMove(PointF pt, MouseEventArgsF evtArgs)
		{			
			XmlNode res = null;

			foreach (XmlNode nd in this.ChildNodes) 
			{
				SupportsMouseEvents visibleShape = nd as SupportsMouseEvents;
				if (visibleShape != null)
				{
					XmlNode n = visibleShape.InternalMouseMove(pt, evtArgs);
					if (n != null)
					{
						res = n;
					}
				}
			}
			return res;
		}

		public override XmlNode InternalMouseOver(PointF pt, MouseEventArgsF evtArgs)
		{
			XmlNode res = null;

			foreach (XmlNode nd in this.ChildNodes) 
			{
				SupportsMouseEvents visibleShape = nd as SupportsMouseEvents;
				if (visibleShape != null)
				{
					XmlNode n = visibleShape.InternalMouseOver(pt, evtArgs);
					if (n != null)
					{
						res = n;
					}
				}
			}	
			return res;
		}

		public override XmlNode InternalMouseUp(PointF pt, MouseEventArgsF evtArgs)
		{
			XmlNode res = null;

			foreach (XmlNode nd in this.ChildNodes) 
			{
				SupportsMouseEvents visibleShape = nd as SupportsMouseEvents;
				if (visibleShape != null)
				{
					XmlNode n = visibleShape.InternalMouseUp(pt, evtArgs);
					if (n != null)
					{
						res = n;
					}
				}
			}			
			return res;
		}

		/// <summary>
		/// Failures from the assignment or from base parsing are stored in LastException and
		/// returned as SVGResult.Exception instead of being thrown.
		/// </summary>
		internal override SVGResult LoadSVGElementFromXMLNode(string attrName, string attrValue)
		{
            try {
                switch (attrName) {
                    case "href":
                    case "xlink:href":
                        //Take both the xlink version and the non-prefixed one as the same.
	                    _href.baseVal = attrValue;
                        return SVGResult.OK;
    
                }
                return base.LoadSVGElementFromXMLNode(attrName, attrValue);
            }
            catch (Exception e) {
                LastException = e;
                return SVGResult.Exception;
            }
		}

		internal override void OnDraw(Graphics g)
		{
			// Transforms are applied before drawing, and the saved state is restored afterwards
			// only when ApplyTransforms returned one.
			GraphicsState gs = ApplyTransforms(this, g);

			Draw(this, g);
			
			if (gs != null)
				g.Restore(gs);
		}

		/// <summary>
		/// Change to initial state in order to redo animations
		/// </summary>
		internal override void Reset()
		{
			base.Reset();
			// Children are reset too, so animations inside the link start again from their initial
			// state.
			foreach (XmlNode nd in this.ChildNodes) 
			{
				CSVGElement svgNode = nd as CSVGElement;
				if (svgNode != null)
				{
					svgNode.Reset();
				}
			}

			//
			// Set the link back to its initial state.
			//
			_href.animVal = _href.baseVal;

		}

		#region ISvgAElement Members

        public ISvgAnimatedString href
        {
            get { return _href; }
        }

		/// <summary>
		/// NOT used in this class. Use href:=value instead
		/// </summary>
		public ISvgAnimatedString target
		{
			
			// Always returns null; the link is held only in href.
			get { return null; }
		}

		#endregion

		/// <summary>
		/// Explicit interface implementation that forwards to the inherited IsEmpty property.
		/// </summary>
		bool IXmlElement.IsEmpty
		{
			get { return IsEmpty; }
			set { IsEmpty = value; }
		}
	}
}
