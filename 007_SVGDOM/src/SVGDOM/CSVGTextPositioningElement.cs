using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Xml;

namespace SVGDOM
{
	/// <summary>
	/// Text layout and drawing. Characters are placed one by one from the shared current point;
	/// the x, y, dx and dy lists move the character at the same index of this element. Each glyph
	/// is added to _graphicsPath, which is filled and stroked like any other shape, and a tspan
	/// or tref child goes on from where the text before it ended.
	/// </summary>
	internal partial class CSVGTextPositioningElement
	{
		private int _chunkStart;

		internal override void OnDraw(Graphics g)
		{
			// Text is laid out only when it is painted, since the glyphs are measured on g.
			if (g == null || this.Display == objectVisibilityType.VISIBILITY_HIDDEN
				|| this.Visibility == objectVisibilityType.VISIBILITY_HIDDEN)
			{
				return;
			}
			GraphicsState state = ApplyTransforms(this, g);
			this.StartLayout();
			this._graphicsPath = new GraphicsPath();
			this._graphicsPath.FillMode = FillMode.Winding;
			this._glyphInfoList = new ArrayList();
			this._internalCharacterPosition = 0;
			this._chunkStart = 0;
			this._characterStartPosition = CSVGTextPositioningElement._currentCharacterPosition;
			this._currentFont = this.CreateFont();
			this.LayOutContent(g);
			this.FinishChunk();
			foreach (glyphInfo glyph in this._glyphInfoList)
			{
				// A space has no outline, and adding an empty path to an empty one fails in GDI+.
				if (glyph.path.PointCount > 0)
				{
					this._graphicsPath.AddPath(glyph.path, false);
				}
			}
			this._bbox = this._graphicsPath.GetBounds();

			Brush brush = GetBrush(this);
			if (brush != null && this._graphicsPath.PointCount > 0)
			{
				PreFillPathGradient(brush, (GraphicsPath)this._graphicsPath.Clone(), g);
				g.FillPath(brush, this._graphicsPath);
			}
			Pen pen = GetPen(this);
			if (pen != null && this._graphicsPath.PointCount > 0)
			{
				g.DrawPath(pen, this._graphicsPath);
			}
			if (state != null)
			{
				g.Restore(state);
			}
		}

		/// <summary>
		/// A text element starts a new layout at the origin; tspan and tref go on from the
		/// current point.
		/// </summary>
		protected virtual void StartLayout()
		{
		}

		/// <summary>
		/// Lays out the text nodes of this element and draws its text children in turn.
		/// </summary>
		protected virtual void LayOutContent(Graphics g)
		{
			foreach (XmlNode node in this.ChildNodes)
			{
				if (node is XmlCharacterData && !(node is XmlComment))
				{
					this.AddText(g, this.CollapseSpaces(node.Value, node.NextSibling == null));
				}
				else
				{
					DrawChildNode(node, g);
				}
			}
		}

		/// <summary>
		/// Without xml:space="preserve" newlines are dropped, tabs become spaces, runs of spaces
		/// become one, and the spaces at the start and end of the whole text are cut.
		/// </summary>
		private string CollapseSpaces(string text, bool isLast)
		{
			if (GetAttribute("xml:space") == "preserve")
			{
				return text.Replace('\n', ' ').Replace('\r', ' ').Replace('\t', ' ');
			}
			text = text.Replace("\n", "").Replace("\r", "").Replace('\t', ' ');
			while (text.IndexOf("  ") != -1)
			{
				text = text.Replace("  ", " ");
			}
			if (CSVGTextPositioningElement._currentCharacterPosition == 0)
			{
				text = text.TrimStart(' ');
			}
			if (isLast && this is CSVGTextElement)
			{
				text = text.TrimEnd(' ');
			}
			return text;
		}

		private Font CreateFont()
		{
			System.Drawing.FontFamily family = System.Drawing.FontFamily.GenericSansSerif;
			foreach (string name in this.FontFamily.Split(','))
			{
				string familyName = name.Trim().Trim('\'', '"');
				if (familyName == "serif")
				{
					family = System.Drawing.FontFamily.GenericSerif;
					break;
				}
				if (familyName == "monospace")
				{
					family = System.Drawing.FontFamily.GenericMonospace;
					break;
				}
				try
				{
					family = new System.Drawing.FontFamily(familyName);
					break;
				}
				catch (ArgumentException)
				{
				}
			}
			System.Drawing.FontStyle style = this.FontStyle | this.FontWeight | this.TextDecoration;
			if (!family.IsStyleAvailable(style))
			{
				style = System.Drawing.FontStyle.Regular;
			}
			return new Font(family, this.FontSize, style, GraphicsUnit.Pixel);
		}

		/// <summary>
		/// How far below its origin AddString puts the baseline. GDI+ implementations differ
		/// here, so it is measured from the bottom of a capital H, which sits on the baseline; the
		/// font's cell ascent serves for a font without one.
		/// </summary>
		private float BaselineOffset(StringFormat format)
		{
			GraphicsPath probe = new GraphicsPath();
			probe.AddString("H", this._currentFont.FontFamily, (int)this._currentFont.Style,
				this._currentFont.Size, PointF.Empty, format);
			if (probe.PointCount > 0)
			{
				return probe.GetBounds().Bottom;
			}
			return this._currentFont.Size * this._currentFont.FontFamily.GetCellAscent(this._currentFont.Style)
				/ this._currentFont.FontFamily.GetEmHeight(this._currentFont.Style);
		}

		internal void AddText(Graphics g, string text)
		{
			StringFormat format = new StringFormat(StringFormat.GenericTypographic);
			format.FormatFlags |= StringFormatFlags.MeasureTrailingSpaces;
			float size = this._currentFont.Size;
			float ascent = this.BaselineOffset(format);
			foreach (char c in text)
			{
				ulong i = this._internalCharacterPosition;
				if (i < this._x.animVal.numberOfItems)
				{
					// An absolute x starts a new chunk, which text-anchor aligns on its own.
					this.FinishChunk();
					CSVGTextPositioningElement._currentPoint.X = this._x.animVal.getItem(i).value;
				}
				if (i < this._y.animVal.numberOfItems)
				{
					CSVGTextPositioningElement._currentPoint.Y = this._y.animVal.getItem(i).value;
				}
				if (i < this._dx.animVal.numberOfItems)
				{
					CSVGTextPositioningElement._currentPoint.X += this._dx.animVal.getItem(i).value;
				}
				if (i < this._dy.animVal.numberOfItems)
				{
					CSVGTextPositioningElement._currentPoint.Y += this._dy.animVal.getItem(i).value;
				}
				PointF pt = CSVGTextPositioningElement._currentPoint;
				// AddString takes the top of the line; AdjustPoint raises the glyph by a quarter of
				// the font size and applies baseline-shift, so that quarter is added back here and
				// the glyph sits on the current point.
				PointF origin = this.AdjustPoint(new PointF(pt.X, pt.Y - ascent + size * 0.25f));
				glyphInfo glyph = new glyphInfo();
				glyph.path = new GraphicsPath();
				glyph.path.AddString(c.ToString(), this._currentFont.FontFamily, (int)this._currentFont.Style,
					size, origin, format);
				float advance = g.MeasureString(c.ToString(), this._currentFont, PointF.Empty, format).Width;
				glyph.bounds = new RectangleF(pt.X, pt.Y - ascent, advance, size);
				this._glyphInfoList.Add(glyph);
				CSVGTextPositioningElement._currentPoint.X += advance;
				this._internalCharacterPosition++;
				CSVGTextPositioningElement._currentCharacterPosition++;
			}
		}

		/// <summary>
		/// Moves the glyphs laid out since the last absolute x by text-anchor: half their width
		/// for middle, all of it for end.
		/// </summary>
		private void FinishChunk()
		{
			int count = this._glyphInfoList.Count;
			if (this.TextAnchor != StringAlignment.Near && count > this._chunkStart)
			{
				float left = ((glyphInfo)this._glyphInfoList[this._chunkStart]).bounds.Left;
				float width = CSVGTextPositioningElement._currentPoint.X - left;
				float shift = (this.TextAnchor == StringAlignment.Center) ? -width / 2 : -width;
				Matrix move = new Matrix();
				move.Translate(shift, 0);
				for (int i = this._chunkStart; i < count; i++)
				{
					glyphInfo glyph = (glyphInfo)this._glyphInfoList[i];
					glyph.path.Transform(move);
					glyph.bounds.Offset(shift, 0);
					this._glyphInfoList[i] = glyph;
				}
				CSVGTextPositioningElement._currentPoint.X += shift;
			}
			this._chunkStart = count;
		}
	}
}
