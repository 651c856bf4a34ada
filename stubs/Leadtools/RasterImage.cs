// Stand-in for the imaging toolkit's RasterImage: the pixels live in a 32bpp ARGB System.Drawing.Bitmap.
using System;
using System.Drawing;
using System.Drawing.Imaging;

namespace Leadtools
{
   public class RasterImageChangedEventArgs : EventArgs
   {
   }

   public class RasterImage : IDisposable
   {
      private Bitmap _bitmap;

      public event EventHandler<RasterImageChangedEventArgs> Changed;

      /// <summary>Copies the pixels of any System.Drawing image (a file loaded with Image.FromFile, say).</summary>
      public RasterImage(Image image)
      {
         _bitmap = Copy(image);
      }

      /// <summary>The pixels. Setting new pixels (or the same bitmap after changing it) raises Changed.</summary>
      public Bitmap Bitmap
      {
         get { return _bitmap; }
         set
         {
            if (value != _bitmap)
            {
               _bitmap.Dispose();
               _bitmap = value;
            }
            if (Changed != null)
               Changed(this, new RasterImageChangedEventArgs());
         }
      }

      public Size ImageSize
      {
         get { return _bitmap.Size; }
      }

      public int Width
      {
         get { return _bitmap.Width; }
      }

      internal int Height
      {
         get { return _bitmap.Height; }
      }

      public RasterImage Clone()
      {
         return new RasterImage(_bitmap);
      }

      public void Dispose()
      {
         _bitmap.Dispose();
      }

      private static Bitmap Copy(Image image)
      {
         Bitmap copy = new Bitmap(image.Width, image.Height, PixelFormat.Format32bppArgb);
         using (Graphics g = Graphics.FromImage(copy))
            g.DrawImage(image, new Rectangle(0, 0, image.Width, image.Height));
         return copy;
      }
   }
}
