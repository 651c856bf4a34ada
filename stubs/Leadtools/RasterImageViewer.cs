// Stand-in for the imaging toolkit's WinForms viewer (Leadtools.WinForms.RasterImageViewer): a Control that
// paints its RasterImage fitted and centred in DisplayRectangle.
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace Leadtools.WinForms
{
   /// <summary>
   /// Paints its RasterImage scaled to fit and centred in DisplayRectangle. UpdateTransform
   /// rebuilds the image-to-control matrix when the image is replaced, when the control is resized
   /// or when the image raises Changed, and OnPaint maps the image's corners through that matrix.
   /// BeginUpdate and EndUpdate keep a counter that holds back invalidation. InteractiveMode and
   /// SizeMode are only stored and never read.
   /// </summary>
   public enum RasterViewerInteractiveMode
   {
      None
   }

   public enum RasterPaintSizeMode
   {
      FitAlways
   }

   public class RasterImageViewer : Control
   {
      private RasterImage _image;
      private Matrix _transform = new Matrix();
      private int _updateLevel;

      public event EventHandler ImageChanged;
      public event EventHandler TransformChanged;
      public event PaintEventHandler PostImagePaint;

      public RasterImageViewer()
      {
         SetStyle(ControlStyles.OptimizedDoubleBuffer | ControlStyles.AllPaintingInWmPaint | ControlStyles.ResizeRedraw | ControlStyles.Selectable, true);
      }

      public RasterViewerInteractiveMode InteractiveMode { get; set; }

      public RasterPaintSizeMode SizeMode { get; set; }

      public RasterImage Image
      {
         get { return _image; }
         set
         {
            if (_image != null)
               _image.Changed -= Image_Changed;
            _image = value;
            if (_image != null)
               _image.Changed += Image_Changed;
            UpdateTransform();
            if (ImageChanged != null)
               ImageChanged(this, EventArgs.Empty);
            Repaint();
         }
      }

      public Size ImageSize
      {
         get { return _image == null ? Size.Empty : _image.ImageSize; }
      }

      /// <summary>Maps image pixels to control pixels.</summary>
      public Matrix Transform
      {
         get { return _transform; }
      }

      public void BeginUpdate()
      {
         _updateLevel++;
      }

      public void EndUpdate()
      {
         if (_updateLevel > 0)
            _updateLevel--;
         Repaint();
      }

      private void Repaint()
      {
         if (_updateLevel == 0)
            Invalidate();
      }

      private void Image_Changed(object sender, RasterImageChangedEventArgs e)
      {
         UpdateTransform();
         Repaint();
      }

      protected override void OnResize(EventArgs e)
      {
         UpdateTransform();
         base.OnResize(e);
      }

      private void UpdateTransform()
      {
         Matrix m = new Matrix();
         Rectangle display = DisplayRectangle;
         if (_image != null && _image.Width > 0 && _image.Height > 0 && display.Width > 0 && display.Height > 0)
         {
            float scale = Math.Min((float)display.Width / _image.Width, (float)display.Height / _image.Height);
            m.Translate(display.X + (display.Width - _image.Width * scale) / 2, display.Y + (display.Height - _image.Height * scale) / 2);
            m.Scale(scale, scale);
         }
         if (_transform.Equals(m))
         {
            m.Dispose();
            return;
         }
         _transform = m;
         if (TransformChanged != null)
            TransformChanged(this, EventArgs.Empty);
      }

      protected override void OnPaint(PaintEventArgs e)
      {
         e.Graphics.Clear(BackColor);
         if (_image != null)
         {
            PointF[] corners = { new PointF(0, 0), new PointF(_image.Width, _image.Height) };
            _transform.TransformPoints(corners);
            e.Graphics.InterpolationMode = InterpolationMode.HighQualityBilinear;
            e.Graphics.DrawImage(_image.Bitmap, RectangleF.FromLTRB(corners[0].X, corners[0].Y, corners[1].X, corners[1].Y));
            if (PostImagePaint != null)
               PostImagePaint(this, e);
         }
         base.OnPaint(e);
      }
   }
}
