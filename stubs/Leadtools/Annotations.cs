// Stand-in for the imaging toolkit's annotations (Leadtools.Annotations): rectangle objects kept in image
// (logical) pixels in a container that draws them through the viewer's transform, a draw designer that makes a
// rectangle from a mouse drag and an edit designer that moves it or resizes it through its control points.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace Leadtools.Annotations
{
   /// <summary>Only pixels are known here: logical units are image pixels, physical units control pixels.</summary>
   public enum AnnUnit
   {
      Pixel
   }

   public struct AnnPoint
   {
      internal float X;
      internal float Y;

      public AnnPoint(float x, float y)
      {
         X = x;
         Y = y;
      }

      /// <summary>
      /// The unit argument is ignored in this stub and the point keeps no unit, unlike the
      /// toolkit's AnnPoint, which records the unit it is given.
      /// </summary>
      public AnnPoint(float x, float y, AnnUnit unit) : this(x, y)
      {
      }
   }

   public struct AnnRectangle
   {
      internal float X;
      internal float Y;
      internal float Width;
      internal float Height;

      public AnnRectangle(float x, float y, float width, float height)
      {
         X = x;
         Y = y;
         Width = width;
         Height = height;
      }

      public RectangleF ToRectangleF()
      {
         return new RectangleF(X, Y, Width, Height);
      }

      internal static AnnRectangle FromRectangleF(RectangleF r)
      {
         return new AnnRectangle(r.X, r.Y, r.Width, r.Height);
      }
   }

   /// <summary>Kept for the caller: only pixels are known here, so no resolution is needed.</summary>
   public class AnnUnitConverter
   {
      public AnnUnitConverter(float dpiX, float dpiY)
      {
      }
   }

   public class AnnTransformer
   {
      private readonly Matrix _transform;

      /// <summary>
      /// The unit converter is ignored in this stub and points pass through the matrix alone as
      /// pixels, unlike the toolkit's transformer, which uses the converter to handle units.
      /// </summary>
      public AnnTransformer(AnnUnitConverter unitConverter, Matrix transform)
      {
         _transform = transform;
      }

      public AnnPoint[] PointToPhysical(AnnPoint[] points)
      {
         PointF[] pts = Array.ConvertAll(points, p => new PointF(p.X, p.Y));
         _transform.TransformPoints(pts);
         return Array.ConvertAll(pts, p => new AnnPoint(p.X, p.Y));
      }
   }

   public class AnnPen
   {
      public AnnPen(Color color, float width)
      {
         Color = color;
         Width = width;
      }

      internal Color Color { get; private set; }
      internal float Width { get; private set; }
   }

   public class AnnBrush
   {
      public AnnBrush(Color color)
      {
         Color = color;
      }

      internal Color Color { get; private set; }
   }

   public abstract class AnnObject : IDisposable
   {
      private Matrix _transform = new Matrix();

      internal AnnContainer Container { get; set; }

      /// <summary>The object's own transform, in logical units.</summary>
      public Matrix Transform
      {
         get { return _transform; }
         internal set { _transform = value; }
      }

      /// <summary>The object's transform followed by its container's: logical to control pixels.</summary>
      public Matrix PhysicalTransform
      {
         get
         {
            Matrix m = _transform.Clone();
            if (Container != null)
               m.Multiply(Container.Transform, MatrixOrder.Append);
            return m;
         }
      }

      public Rectangle InvalidRectangle
      {
         get
         {
            Rectangle r = Rectangle.Round(PhysicalBounds);
            r.Inflate(2, 2);
            return r;
         }
      }

      internal abstract RectangleF LogicalBounds { get; }

      internal RectangleF PhysicalBounds
      {
         get
         {
            RectangleF b = LogicalBounds;
            PointF[] pts = { b.Location, new PointF(b.Right, b.Bottom) };
            using (Matrix m = PhysicalTransform)
               m.TransformPoints(pts);
            return RectangleF.FromLTRB(Math.Min(pts[0].X, pts[1].X), Math.Min(pts[0].Y, pts[1].Y), Math.Max(pts[0].X, pts[1].X), Math.Max(pts[0].Y, pts[1].Y));
         }
      }

      internal bool HitTest(AnnPoint physical, int buffer)
      {
         RectangleF r = PhysicalBounds;
         r.Inflate(buffer, buffer);
         return r.Contains(physical.X, physical.Y);
      }

      internal abstract void Draw(Graphics g);

      internal abstract AnnObject Clone();

      public void Dispose()
      {
         _transform.Dispose();
      }
   }

   public class AnnRectangleObject : AnnObject
   {
      public AnnRectangle Bounds { get; internal set; }
      public AnnPen Pen { get; set; }
      public AnnBrush Brush { get; set; }

      internal override RectangleF LogicalBounds
      {
         get { return Bounds.ToRectangleF(); }
      }

      internal override void Draw(Graphics g)
      {
         RectangleF r = PhysicalBounds;
         if (Brush != null)
            using (SolidBrush b = new SolidBrush(Brush.Color))
               g.FillRectangle(b, r);
         if (Pen != null)
            using (Pen p = new Pen(Pen.Color, Pen.Width))
               g.DrawRectangle(p, r.X, r.Y, r.Width, r.Height);
      }

      internal override AnnObject Clone()
      {
         AnnRectangleObject copy = new AnnRectangleObject();
         copy.Bounds = Bounds;
         copy.Pen = Pen;
         copy.Brush = Brush;
         copy.Transform = Transform.Clone();
         return copy;
      }
   }

   public class AnnObjectCollection : Collection<AnnObject>
   {
      private readonly AnnContainer _owner;

      internal AnnObjectCollection(AnnContainer owner)
      {
         _owner = owner;
      }

      protected override void InsertItem(int index, AnnObject item)
      {
         item.Container = _owner;
         base.InsertItem(index, item);
      }

      protected override void RemoveItem(int index)
      {
         this[index].Container = null;
         base.RemoveItem(index);
      }

      protected override void ClearItems()
      {
         foreach (AnnObject obj in this)
            obj.Container = null;
         base.ClearItems();
      }
   }

   public class AnnContainer
   {
      public AnnContainer()
      {
         Transform = new Matrix();
         Objects = new AnnObjectCollection(this);
      }

      /// <summary>The image area, in logical units.</summary>
      public AnnRectangle Bounds { get; set; }
      /// <summary>Logical (image) to physical (control) pixels.</summary>
      public Matrix Transform { get; set; }
      public AnnUnitConverter UnitConverter { get; set; }
      public AnnObjectCollection Objects { get; private set; }

      internal AnnEditDesigner Editor { get; set; }

      /// <summary>The topmost object within buffer control pixels of a control-pixel point, or null.</summary>
      public AnnObject HitTest(AnnPoint point, int buffer)
      {
         for (int i = Objects.Count - 1; i >= 0; i--)
            if (Objects[i].HitTest(point, buffer))
               return Objects[i];
         return null;
      }

      /// <summary>Draws the objects, then the control points of the object being edited.</summary>
      public void Draw(Graphics g)
      {
         foreach (AnnObject obj in Objects)
            obj.Draw(g);
         if (Editor != null && Objects.Contains(Editor.EditObject))
            Editor.DrawControlPoints(g);
      }

      internal PointF ToLogical(Point physical)
      {
         PointF[] pts = { physical };
         using (Matrix inverse = Transform.Clone())
         {
            inverse.Invert();
            inverse.TransformPoints(pts);
         }
         return pts[0];
      }
   }

   public abstract class AnnControlPoint
   {
      protected AnnControlPoint()
      {
         Size = new SizeF(8, 8);
      }

      /// <summary>In control pixels, the same at any zoom.</summary>
      public SizeF Size { get; private set; }

      public bool HitTest(AnnPoint testPoint, AnnPoint location, AnnUnitConverter unitConverter, int buffer)
      {
         return Math.Abs(testPoint.X - location.X) <= Size.Width / 2 + buffer && Math.Abs(testPoint.Y - location.Y) <= Size.Height / 2 + buffer;
      }

      internal void Draw(Graphics g, AnnPoint location)
      {
         RectangleF r = new RectangleF(location.X - Size.Width / 2, location.Y - Size.Height / 2, Size.Width, Size.Height);
         DrawShape(g, r);
      }

      internal abstract void DrawShape(Graphics g, RectangleF r);
   }

   public class AnnRectangleControlPoint : AnnControlPoint
   {
      internal override void DrawShape(Graphics g, RectangleF r)
      {
         g.FillRectangle(Brushes.White, r);
         g.DrawRectangle(Pens.Black, r.X, r.Y, r.Width, r.Height);
      }
   }

   public class AnnEllipseControlPoint : AnnControlPoint
   {
      internal override void DrawShape(Graphics g, RectangleF r)
      {
         g.FillEllipse(Brushes.White, r);
         g.DrawEllipse(Pens.Black, r);
      }
   }

   public enum AnnDesignerOperationStatus
   {
      End,
      Canceled
   }

   public abstract class AnnDesigner
   {
      public Control Owner { get; set; }
      public AnnContainer Container { get; set; }
      /// <summary>Kept for the caller; this stand-in does not confine the cursor.</summary>
      public bool ClipCursor { get; set; }

      public abstract bool MouseDown(MouseEventArgs e);
      public abstract bool MouseMove(MouseEventArgs e);
      public abstract bool MouseUp(MouseEventArgs e);
      public abstract void Cancel();

      protected void Invalidate()
      {
         if (Owner != null)
            Owner.Invalidate();
      }
   }

   public class AnnDrawDesignerEventArgs : EventArgs
   {
      internal AnnDrawDesignerEventArgs(AnnObject obj, AnnDesignerOperationStatus status)
      {
         Object = obj;
         OperationStatus = status;
      }

      public AnnObject Object { get; private set; }
      public AnnDesignerOperationStatus OperationStatus { get; private set; }
   }

   /// <summary>Draws a copy of ObjectTemplate (a rectangle) from the point where the left button goes down to where it comes up.</summary>
   public class AnnDrawDesigner : AnnDesigner
   {
      private AnnRectangleObject _drawing;
      private PointF _start;

      public AnnObject ObjectTemplate { get; set; }

      public event EventHandler<AnnDrawDesignerEventArgs> Draw;

      public override bool MouseDown(MouseEventArgs e)
      {
         if (e.Button != MouseButtons.Left || Container == null || !(ObjectTemplate is AnnRectangleObject))
            return false;
         _start = Clamp(Container.ToLogical(e.Location));
         _drawing = (AnnRectangleObject)ObjectTemplate.Clone();
         _drawing.Bounds = new AnnRectangle(_start.X, _start.Y, 0, 0);
         Container.Objects.Add(_drawing);
         return true;
      }

      public override bool MouseMove(MouseEventArgs e)
      {
         if (_drawing == null)
            return false;
         PointF p = Clamp(Container.ToLogical(e.Location));
         _drawing.Bounds = AnnRectangle.FromRectangleF(RectangleF.FromLTRB(Math.Min(p.X, _start.X), Math.Min(p.Y, _start.Y), Math.Max(p.X, _start.X), Math.Max(p.Y, _start.Y)));
         Invalidate();
         return true;
      }

      public override bool MouseUp(MouseEventArgs e)
      {
         if (_drawing == null)
            return false;
         MouseMove(e);
         AnnRectangleObject drawn = _drawing;
         _drawing = null;
         if (drawn.Bounds.Width >= 1 && drawn.Bounds.Height >= 1)
            OnDraw(drawn, AnnDesignerOperationStatus.End);
         else
         {
            Container.Objects.Remove(drawn);
            OnDraw(drawn, AnnDesignerOperationStatus.Canceled);
         }
         return true;
      }

      public override void Cancel()
      {
         if (_drawing == null)
            return;
         Container.Objects.Remove(_drawing);
         AnnObject drawn = _drawing;
         _drawing = null;
         Invalidate();
         OnDraw(drawn, AnnDesignerOperationStatus.Canceled);
      }

      private void OnDraw(AnnObject obj, AnnDesignerOperationStatus status)
      {
         if (Draw != null)
            Draw(this, new AnnDrawDesignerEventArgs(obj, status));
      }

      private PointF Clamp(PointF p)
      {
         RectangleF b = Container.Bounds.ToRectangleF();
         return new PointF(Math.Max(b.Left, Math.Min(b.Right, p.X)), Math.Max(b.Top, Math.Min(b.Bottom, p.Y)));
      }
   }

   public enum AnnEditDesignerOperation
   {
      MoveObject,
      MoveControlPoint
   }

   public class AnnEditDesignerEventArgs : EventArgs
   {
      internal AnnEditDesignerEventArgs()
      {
      }
   }

   /// <summary>Moves EditObject with a drag on it, or one of its control points with a drag on that point.</summary>
   public abstract class AnnEditDesigner : AnnDesigner
   {
      private bool _working;
      private AnnEditDesignerOperation _operation;
      private int _controlPointIndex;
      private PointF _last;

      protected AnnEditDesigner()
      {
         ControlPoints = new List<AnnControlPoint>();
         for (int i = 0; i < ControlPointCount; i++)
            ControlPoints.Add(new AnnRectangleControlPoint());
      }

      public AnnObject EditObject { get; set; }
      public IList<AnnControlPoint> ControlPoints { get; private set; }
      public int HitTestBuffer { get; set; }
      public int ControlPointsHitTestBuffer { get; set; }
      /// <summary>Kept for the caller; this stand-in offers no rotation.</summary>
      public bool Rotate { get; set; }

      public event EventHandler<AnnEditDesignerEventArgs> Edit;

      public abstract int ControlPointCount { get; }

      /// <summary>The control points' locations in logical units.</summary>
      public abstract AnnPoint[] GetControlPointsLocation();

      public void Start()
      {
         Container.Editor = this;
         Invalidate();
      }

      public void End()
      {
         _working = false;
         if (Container != null && Container.Editor == this)
            Container.Editor = null;
         Invalidate();
      }

      /// <summary>Starts moving the object, or the control point of that index among GetControlPointsLocation's.</summary>
      protected virtual bool StartWorking(AnnEditDesignerOperation operation, int controlPointIndex, bool clipCursor, object hittestObject)
      {
         _operation = operation;
         _controlPointIndex = controlPointIndex;
         _working = true;
         return true;
      }

      public override bool MouseDown(MouseEventArgs e)
      {
         if (e.Button != MouseButtons.Left || EditObject == null || Container == null || !Container.Objects.Contains(EditObject))
            return false;
         AnnPoint test = new AnnPoint(e.X, e.Y);
         AnnPoint[] pts = PhysicalControlPoints();
         bool started = false;
         for (int i = 0; i < pts.Length && !started; i++)
            if (ControlPoints[i] != null && ControlPoints[i].HitTest(test, pts[i], Container.UnitConverter, ControlPointsHitTestBuffer))
               started = StartWorking(AnnEditDesignerOperation.MoveControlPoint, i, ClipCursor, ControlPoints[i]);
         if (!started && EditObject.HitTest(test, HitTestBuffer))
            started = StartWorking(AnnEditDesignerOperation.MoveObject, -1, ClipCursor, EditObject);
         _last = Container.ToLogical(e.Location);
         return started;
      }

      public override bool MouseMove(MouseEventArgs e)
      {
         if (!_working)
            return false;
         PointF p = Container.ToLogical(e.Location);
         if (_operation == AnnEditDesignerOperation.MoveObject)
            MoveObject(p.X - _last.X, p.Y - _last.Y);
         else
            MoveControlPoint(_controlPointIndex, p.X - _last.X, p.Y - _last.Y);
         _last = p;
         Invalidate();
         return true;
      }

      public override bool MouseUp(MouseEventArgs e)
      {
         if (!_working)
            return false;
         MouseMove(e);
         _working = false;
         if (Edit != null)
            Edit(this, new AnnEditDesignerEventArgs());
         return true;
      }

      public override void Cancel()
      {
         _working = false;
      }

      internal abstract void MoveObject(float dx, float dy);

      internal abstract void MoveControlPoint(int index, float dx, float dy);

      internal void DrawControlPoints(Graphics g)
      {
         AnnPoint[] pts = PhysicalControlPoints();
         for (int i = 0; i < pts.Length && i < ControlPoints.Count; i++)
            if (ControlPoints[i] != null)
               ControlPoints[i].Draw(g, pts[i]);
      }

      private AnnPoint[] PhysicalControlPoints()
      {
         using (Matrix m = EditObject.PhysicalTransform)
            return new AnnTransformer(Container.UnitConverter, m).PointToPhysical(GetControlPointsLocation());
      }
   }

   /// <summary>Edits an AnnRectangleObject through eight control points: corners and edge middles, clockwise from the top-left.</summary>
   public class AnnRectangleEditDesigner : AnnEditDesigner
   {
      public override int ControlPointCount
      {
         get { return 8; }
      }

      private AnnRectangleObject Rectangle
      {
         get { return (AnnRectangleObject)EditObject; }
      }

      public override AnnPoint[] GetControlPointsLocation()
      {
         RectangleF r = Rectangle.Bounds.ToRectangleF();
         float cx = r.X + r.Width / 2, cy = r.Y + r.Height / 2;
         return new[]
         {
            new AnnPoint(r.Left, r.Top), new AnnPoint(cx, r.Top), new AnnPoint(r.Right, r.Top), new AnnPoint(r.Right, cy),
            new AnnPoint(r.Right, r.Bottom), new AnnPoint(cx, r.Bottom), new AnnPoint(r.Left, r.Bottom), new AnnPoint(r.Left, cy)
         };
      }

      internal override void MoveObject(float dx, float dy)
      {
         RectangleF r = Rectangle.Bounds.ToRectangleF();
         RectangleF b = Container.Bounds.ToRectangleF();
         r.X = Math.Max(b.Left, Math.Min(b.Right - r.Width, r.X + dx));
         r.Y = Math.Max(b.Top, Math.Min(b.Bottom - r.Height, r.Y + dy));
         Rectangle.Bounds = AnnRectangle.FromRectangleF(r);
      }

      internal override void MoveControlPoint(int index, float dx, float dy)
      {
         RectangleF r = Rectangle.Bounds.ToRectangleF();
         float left = r.Left, top = r.Top, right = r.Right, bottom = r.Bottom;
         if (index == 0 || index == 6 || index == 7) left += dx;
         if (index >= 2 && index <= 4) right += dx;
         if (index <= 2) top += dy;
         if (index >= 4 && index <= 6) bottom += dy;
         r = RectangleF.FromLTRB(Math.Min(left, right - 1), Math.Min(top, bottom - 1), Math.Max(right, left + 1), Math.Max(bottom, top + 1));
         Rectangle.Bounds = AnnRectangle.FromRectangleF(RectangleF.Intersect(r, Container.Bounds.ToRectangleF()));
      }
   }
}
