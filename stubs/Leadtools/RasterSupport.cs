// Stand-in for the imaging toolkit's licence check (RasterSupport), its colour type (RasterColor) and its
// logical/physical point transformer (Transformer).
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Leadtools
{
   public enum RasterSupportType
   {
   }

   public static class RasterSupport
   {
      /// <summary>The toolkit's licence check. This stand-in accepts no key: nothing is ever unlocked.</summary>
      public static void Unlock(RasterSupportType type, string key)
      {
      }
   }

   public struct RasterColor
   {
      public byte R;
      public byte G;
      public byte B;

      public static RasterColor FromGdiPlusColor(Color color)
      {
         RasterColor c;
         c.R = color.R;
         c.G = color.G;
         c.B = color.B;
         return c;
      }
   }

   /// <summary>Maps control (physical) points back to image (logical) points through a viewer's transform.</summary>
   public class Transformer
   {
      private readonly Matrix _transform;

      public Transformer(Matrix transform)
      {
         _transform = transform;
      }

      public PointF PointToLogical(PointF point)
      {
         PointF[] pts = { point };
         using (Matrix inverse = _transform.Clone())
         {
            inverse.Invert();
            inverse.TransformPoints(pts);
         }
         return pts[0];
      }
   }
}
