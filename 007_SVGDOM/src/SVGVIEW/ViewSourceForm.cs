/*
 * Shows the document as text in a read-only, monospaced, unwrapped box that fills the form. The
 * text is built once, when the form loads, so document must be set before the form is shown; if it
 * is null the box stays empty.
 */
using System;
using System.IO;
using System.Windows.Forms;
using SVGDOM;

namespace SVGVIEW
{
	/// <summary>
	/// Shows the markup of the loaded document, read-only.
	/// </summary>
	public class ViewSourceForm : Form
	{
		private TextBox _source;
		internal CSVGDocument document;
		/// <summary>
		/// The file the document came from.
		/// </summary>
		public string FileName;

		public ViewSourceForm()
		{
			_source = new TextBox();
			_source.Multiline = true;
			_source.ReadOnly = true;
			_source.ScrollBars = ScrollBars.Both;
			_source.WordWrap = false;
			_source.Dock = DockStyle.Fill;
			_source.Font = new System.Drawing.Font(System.Drawing.FontFamily.GenericMonospace, 9f);
			Controls.Add(_source);
			Width = 640;
			Height = 480;
			StartPosition = FormStartPosition.CenterParent;
		}

		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad(e);
			if (document != null)
			{
				StringWriter writer = new StringWriter();
				document.Save(writer);
				// Line ends are first reduced to \n and then expanded to \r\n, which a multiline
				// TextBox needs to break lines; for example "a\r\nb\nc" becomes "a\r\nb\r\nc" and
				// no \r is doubled.
				_source.Text = writer.ToString().Replace("\r\n", "\n").Replace("\n", "\r\n");
			}
		}
	}
}
