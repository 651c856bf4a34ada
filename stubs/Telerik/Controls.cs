// Stand-in for the control suite's buttons, check and radio buttons, track bar, panel and ellipse shape:
// thin subclasses of the WinForms controls they resemble, each with an element tree for theme names.
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Telerik.WinControls
{
   /// <summary>The theme settings of a control.</summary>
   public class RadElementTree
   {
      public bool EnableApplicationThemeName { get; set; }
      public string ThemeName { get; set; }
   }

   public interface IComponentTreeHandler
   {
      RadElementTree ElementTree { get; }
   }

   /// <summary>Stands in for the suite's ellipse shape; the controls here stay rectangular.</summary>
   public class EllipseShape : Component
   {
   }
}

namespace Telerik.WinControls.UI
{
   public class RadButton : Button, IComponentTreeHandler
   {
      private readonly RadElementTree _elementTree = new RadElementTree();

      public RadElementTree ElementTree
      {
         get { return _elementTree; }
      }

      public string ThemeName
      {
         get { return _elementTree.ThemeName; }
         set { _elementTree.ThemeName = value; }
      }
   }

   public class RadCheckBox : CheckBox, IComponentTreeHandler
   {
      private readonly RadElementTree _elementTree = new RadElementTree();

      public RadElementTree ElementTree
      {
         get { return _elementTree; }
      }
   }

   public class RadRadioButton : RadioButton, IComponentTreeHandler
   {
      private readonly RadElementTree _elementTree = new RadElementTree();

      /// <summary>Raised whenever IsChecked changes, for the button going off and for the one going on.</summary>
      public event EventHandler ToggleStateChanged;

      public RadElementTree ElementTree
      {
         get { return _elementTree; }
      }

      public bool IsChecked
      {
         get { return Checked; }
         set { Checked = value; }
      }

      protected override void OnCheckedChanged(EventArgs e)
      {
         base.OnCheckedChanged(e);
         if (ToggleStateChanged != null)
            ToggleStateChanged(this, e);
      }
   }

   public class RadTrackBar : TrackBar, IComponentTreeHandler
   {
      private readonly RadElementTree _elementTree = new RadElementTree();

      public RadElementTree ElementTree
      {
         get { return _elementTree; }
      }

      /// <summary>The spacing of the drawn ticks.</summary>
      public int SmallTickFrequency
      {
         get { return TickFrequency; }
         set { TickFrequency = value; }
      }

      /// <summary>Kept for the caller: the WinForms track bar draws one kind of tick.</summary>
      public int LargeTickFrequency { get; set; }
   }

   public class RadPanel : Panel, IComponentTreeHandler
   {
      private readonly RadElementTree _elementTree = new RadElementTree();

      public RadElementTree ElementTree
      {
         get { return _elementTree; }
      }
   }
}
