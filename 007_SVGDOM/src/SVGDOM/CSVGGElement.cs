using System.Xml;
#if WindowsCE
using Microsoft.WindowsCE.Forms;
using System.Windows.CE.Forms; 
#else 
using System.Windows.Forms;
#endif
using System.Drawing;
using System.Drawing.Drawing2D;
using SVGVIEW;

namespace SVGDOM
{
	/// <summary>
	/// SVGGElement feature set.
	/// </summary>
	internal class CSVGGElement : CSVGVisibleShape, ISvgGElement, SVGDOM.Extended.MouseEvents
	{
		internal CSVGVisibleShape mouseoverElement;
		public CSVGGElement(string prefix, string localName, string namespaceURI, XmlDocument doc):base(prefix,localName,namespaceURI,doc)
		{
		}

		#region INTERNAL MOUSE EVENT HANDLING
		public override XmlNode InternalMouseClick(PointF pt, MouseEventArgsF evtArgs)
		{
			if (Display == objectVisibilityType.VISIBILITY_HIDDEN || Visibility == objectVisibilityType.VISIBILITY_HIDDEN)
				return null;
			XmlNode resultNode = null;
			PointF ptTransformed = TransformPoint(pt);
			foreach(XmlNode node in this.ChildNodes)
			{
				SVGDOM.Internal.SupportsMouseEvents mouseEventsNode = node as SVGDOM.Internal.SupportsMouseEvents;
				if (mouseEventsNode != null)
				{
					XmlNode tempNode = mouseEventsNode.InternalMouseClick(ptTransformed,evtArgs);
					if (tempNode != null)
						resultNode = tempNode;
				}
			}
			if (resultNode != null)
			{
				FireMouseClick(evtArgs);
				((CSVGSVGElement)OwnerSVGElement).OnMouseClick(this,evtArgs);
			}
			return resultNode;
		}

		public override XmlNode InternalMouseDown(PointF pt, MouseEventArgsF evtArgs)
		{
			if (Display == objectVisibilityType.VISIBILITY_HIDDEN || Visibility == objectVisibilityType.VISIBILITY_HIDDEN)
				return null;
			XmlNode resultNode = null;
			PointF ptTransformed = TransformPoint(pt);
			foreach(XmlNode node in this.ChildNodes)
			{
				SVGDOM.Internal.SupportsMouseEvents mouseEventsNode = node as SVGDOM.Internal.SupportsMouseEvents;
				if (mouseEventsNode != null)
				{
					XmlNode tempNode = mouseEventsNode.InternalMouseDown(ptTransformed,evtArgs);
					if (tempNode != null)
						resultNode = tempNode;
				}
			}
			if (resultNode != null)
			{
				FireMouseDown(evtArgs);
				((CSVGSVGElement)OwnerSVGElement).OnMouseDown(this,evtArgs);
			}
			return resultNode;
		}

		public override XmlNode InternalMouseMove(PointF pt, MouseEventArgsF evtArgs)
		{
			if (Display == objectVisibilityType.VISIBILITY_HIDDEN || Visibility == objectVisibilityType.VISIBILITY_HIDDEN)
				return null;
			XmlNode resultNode = null;
			PointF ptTransformed = TransformPoint(pt);
			foreach(XmlNode node in this.ChildNodes)
			{
				SVGDOM.Internal.SupportsMouseEvents mouseEventsNode = node as SVGDOM.Internal.SupportsMouseEvents;
				if (mouseEventsNode != null)
				{
					XmlNode tempNode = mouseEventsNode.InternalMouseMove(ptTransformed,evtArgs);
					if (tempNode != null)
						resultNode = tempNode;
				}
			}
			if (resultNode != null)
			{
				FireMouseMove(evtArgs);
				((CSVGSVGElement)OwnerSVGElement).OnMouseMove(this,evtArgs);
			}
			return resultNode;
		}

		public override XmlNode InternalMouseOver(PointF pt, MouseEventArgsF evtArgs)
		{
			if (Display == objectVisibilityType.VISIBILITY_HIDDEN || Visibility == objectVisibilityType.VISIBILITY_HIDDEN)
				return null;
			XmlNode resultNode = null;
			PointF ptTransformed = TransformPoint(pt);
			foreach(XmlNode node in this.ChildNodes)
			{
				SVGDOM.Internal.SupportsMouseEvents mouseEventsNode = node as SVGDOM.Internal.SupportsMouseEvents;
				if (mouseEventsNode != null)
				{
					XmlNode tempNode = mouseEventsNode.InternalMouseOver(ptTransformed,evtArgs);
					if (tempNode != null)
						resultNode = tempNode;
				}
			}
			if (resultNode != null)
			{
				FireMouseOver(evtArgs);
				((CSVGSVGElement)OwnerSVGElement).OnMouseOver(this,evtArgs);
			}
			return resultNode;
		}

		public override XmlNode InternalMouseUp(PointF pt, MouseEventArgsF evtArgs)
		{
			if (Display == objectVisibilityType.VISIBILITY_HIDDEN || Visibility == objectVisibilityType.VISIBILITY_HIDDEN)
				return null;
			XmlNode resultNode = null;
			PointF ptTransformed = TransformPoint(pt);
			foreach(XmlNode node in this.ChildNodes)
			{
				SVGDOM.Internal.SupportsMouseEvents mouseEventsNode = node as SVGDOM.Internal.SupportsMouseEvents;
				if (mouseEventsNode != null)
				{
					XmlNode tempNode = mouseEventsNode.InternalMouseUp(ptTransformed,evtArgs);
					if (tempNode != null)
						resultNode = tempNode;
				}
			}
			if (resultNode != null)
			{
				FireMouseUp(evtArgs);
				((CSVGSVGElement)OwnerSVGElement).OnMouseUp(this,evtArgs);
			}
			return resultNode;
		}
		#endregion

		internal override void OnDraw(Graphics g)
		{
			SVGViewControl scSVGUserControl = ((CSVGDocument)OwnerDocument).SVGUserControl as SVGViewControl;
			float opacity = Opacity;
			GraphicsState state=ApplyTransforms(this,g);
			if (UseSpecialClipPath)
			{
				XmlElement element = OwnerDocument.GetElementById(SpecialClipPathID);
				SvgClipPathElement clipPathElement = element as SvgClipPathElement;
				GraphicsPath gp = clipPathElement != null ? clipPathElement.GetGraphicsPath() : null;
				if (gp != null)
				{
					Region reg = new Region(gp);
					if (state==null)
						state = g.Save();
					g.Clip = reg;
				}
			}
			if (opacity == 1.0f)
			{
				Draw(this,g);
			}
			else
			{
				// To imeplement opacity we will draw all nodes to bitmap and next we draw bitmap to surface with specific opacity...
				Bitmap bmp = new Bitmap(scSVGUserControl.Width,scSVGUserControl.Height,g);
				Graphics gBmp = Graphics.FromImage(bmp);
				gBmp.SmoothingMode = SmoothingMode.AntiAlias;
				gBmp.CompositingQuality =  System.Drawing.Drawing2D.CompositingQuality.HighQuality;
				gBmp.Transform = (System.Drawing.Drawing2D.Matrix)(g.Transform.Clone());
				Draw(this,gBmp);
				System.Drawing.Imaging.ImageAttributes imageAttrs = new System.Drawing.Imaging.ImageAttributes();
				System.Drawing.Imaging.ColorMatrix clrMatrix = new System.Drawing.Imaging.ColorMatrix();
				clrMatrix.Matrix33 = opacity;
				imageAttrs.SetColorMatrix(clrMatrix,System.Drawing.Imaging.ColorMatrixFlag.Default,System.Drawing.Imaging.ColorAdjustType.Bitmap);
				GraphicsState imgState = g.Save();
				g.ResetTransform();
				g.DrawImage(bmp,new Rectangle(0,0,scSVGUserControl.Width,scSVGUserControl.Height),0,0,bmp.Width,bmp.Height,GraphicsUnit.Pixel,imageAttrs);
				g.Restore(imgState);
				bmp.Dispose();
				gBmp.Dispose();
			}
			if (state != null)
				g.Restore(state);
		}

		internal override void Reset()
		{
			// We have to handle a ShadowDom referance also!
			foreach(XmlNode node in this.ChildNodes)
			{
				CSVGElement elem = node as CSVGElement;
				if (elem != null)
					elem.Reset();
				else if (node.NodeType == XmlNodeType.EntityReference)
				{
					foreach(XmlNode child in node.ChildNodes)
					{
						CSVGElement childElem = child as CSVGElement;
						if (childElem != null)
						{
							childElem.ShadowDomParentNode = this;
							childElem.Reset();
						}
					}
				}
			}
			base.Reset ();
		}
	}
}
