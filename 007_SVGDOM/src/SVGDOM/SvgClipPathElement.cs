using System;
using System.Drawing.Drawing2D;
using System.Xml;
using SVGDOM.Internal;

namespace SVGDOM
{
	/// <summary>
	/// The clipPath element: never painted itself; a group that names it with clip-path is
	/// clipped to the outline of its children.
	/// </summary>
	internal class SvgClipPathElement : CSVGTransformableObject, ISvgClipPathElement
	{
		private CSVGAnimatedEnumeration _clipPathUnits;

		public SvgClipPathElement(string prefix, string localName, string namespaceURI, XmlDocument doc)
			: base(prefix, localName, namespaceURI, doc)
		{
			_clipPathUnits = new CSVGAnimatedEnumeration();
			_clipPathUnits.baseVal = (ushort)SVGUnitTypes.SVG_UNIT_TYPE_USERSPACEONUSE;
		}

		/// <summary>
		/// The children's outlines, each moved by its own transform, joined and then moved by
		/// this element's transform; null when no child has an outline.
		/// </summary>
		internal GraphicsPath GetGraphicsPath()
		{
			GraphicsPath clip = null;
			foreach (XmlNode node in ChildNodes)
			{
				ICachedPath shape = node as ICachedPath;
				if (shape == null || shape.AssembledPath == null)
					continue;
				GraphicsPath part = (GraphicsPath)shape.AssembledPath.Clone();
				CSVGTransformableObject transformable = node as CSVGTransformableObject;
				if (transformable != null)
					part.Transform(transformable.GetMatrix());
				if (clip == null)
				{
					clip = new GraphicsPath();
					clip.FillMode = FillMode.Winding;
				}
				clip.AddPath(part, false);
			}
			if (clip != null)
				clip.Transform(GetMatrix());
			return clip;
		}

		internal override SVGResult LoadSVGElementFromXMLNode(string attrName, string attrValue)
		{
			if (attrName == "clipPathUnits")
			{
				_clipPathUnits.baseVal = (ushort)(attrValue == "objectBoundingBox" ?
					SVGUnitTypes.SVG_UNIT_TYPE_OBJECTBOUNDINGBOX : SVGUnitTypes.SVG_UNIT_TYPE_USERSPACEONUSE);
				return SVGResult.OK;
			}
			return base.LoadSVGElementFromXMLNode(attrName, attrValue);
		}

		internal override void Reset()
		{
			base.Reset();
			_clipPathUnits.ResetAnimatedValue();
			foreach (XmlNode node in ChildNodes)
			{
				CSVGElement element = node as CSVGElement;
				if (element != null)
					element.Reset();
			}
		}

		public ISvgAnimatedEnumeration ClipPathUnits
		{
			get
			{
				return _clipPathUnits;
			}
		}
	}
}
