// Stand-in for the control suite's page view in its explorer-bar mode: pages one under another, each under a
// header that expands and collapses its content.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Telerik.WinControls.UI
{
   /// <summary>
   /// Stacks pages top to bottom. The pages are the view's child controls, each a Panel whose
   /// header Button toggles IsContentVisible. Toggling saves or restores the page height, shows or
   /// hides the page's other children, raises PageExpanded or PageCollapsed and lays the view out
   /// again. OnLayout makes each page full width and sets AutoScrollMinSize to the pages' total
   /// height, but does nothing between BeginInit and EndInit.
   /// </summary>
   public class RadPageViewEventArgs : EventArgs
   {
      internal RadPageViewEventArgs(RadPageViewPage page)
      {
         Page = page;
      }

      public RadPageViewPage Page { get; private set; }
   }

   /// <summary>The strip of page headers; its font is the headers' font.</summary>
   public class RadPageViewExplorerBarElement
   {
      private readonly RadPageView _owner;

      internal RadPageViewExplorerBarElement(RadPageView owner)
      {
         _owner = owner;
      }

      public Font Font
      {
         set
         {
            foreach (RadPageViewPage page in _owner.Pages)
               page.HeaderFont = value;
            _owner.PerformLayout();
         }
      }
   }

   /// <summary>The pages are the view's child controls, in their order.</summary>
   public class RadPageViewPageCollection : IEnumerable<RadPageViewPage>
   {
      private readonly RadPageView _owner;

      internal RadPageViewPageCollection(RadPageView owner)
      {
         _owner = owner;
      }

      public void Add(RadPageViewPage page)
      {
         _owner.Controls.Add(page);
      }

      public IEnumerator<RadPageViewPage> GetEnumerator()
      {
         List<RadPageViewPage> pages = new List<RadPageViewPage>();
         foreach (Control c in _owner.Controls)
            if (c is RadPageViewPage)
               pages.Add((RadPageViewPage)c);
         return pages.GetEnumerator();
      }

      IEnumerator IEnumerable.GetEnumerator()
      {
         return GetEnumerator();
      }
   }

   public class RadPageView : ScrollableControl, IComponentTreeHandler, ISupportInitialize
   {
      private readonly RadElementTree _elementTree = new RadElementTree();
      private readonly RadPageViewExplorerBarElement _explorerBar;
      private int _initLevel;

      public event EventHandler<RadPageViewEventArgs> PageExpanded;
      public event EventHandler<RadPageViewEventArgs> PageCollapsed;

      public RadPageView()
      {
         _explorerBar = new RadPageViewExplorerBarElement(this);
         Pages = new RadPageViewPageCollection(this);
         AutoScroll = true;
      }

      public RadElementTree ElementTree
      {
         get { return _elementTree; }
      }

      public RadPageViewPageCollection Pages { get; private set; }

      /// <summary>
      /// Only index 0 is accepted, and it gives the header strip, whose Font setter restyles every
      /// page header.
      /// </summary>
      public RadPageViewExplorerBarElement GetChildAt(int index)
      {
         if (index != 0)
            throw new ArgumentOutOfRangeException("index");
         return _explorerBar;
      }

      public void BeginInit()
      {
         _initLevel++;
      }

      public void EndInit()
      {
         if (_initLevel > 0)
            _initLevel--;
         PerformLayout();
      }

      internal void OnPageToggled(RadPageViewPage page)
      {
         EventHandler<RadPageViewEventArgs> handler = page.IsContentVisible ? PageExpanded : PageCollapsed;
         if (handler != null)
            handler(this, new RadPageViewEventArgs(page));
         PerformLayout();
      }

      /// <summary>Stacks the pages from the top, each as wide as the view.</summary>
      protected override void OnLayout(LayoutEventArgs levent)
      {
         if (_initLevel > 0)
            return;
         int height = 0;
         foreach (RadPageViewPage page in Pages)
            height += page.Height;
         int width = Width - (height > Height ? SystemInformation.VerticalScrollBarWidth : 0);
         int y = AutoScrollPosition.Y;
         foreach (RadPageViewPage page in Pages)
         {
            page.SetBounds(0, y, width, page.Height);
            y += page.Height;
         }
         Size min = new Size(0, height);
         if (AutoScrollMinSize != min)
            AutoScrollMinSize = min;
         base.OnLayout(levent);
      }
   }

   /// <summary>A page: a header button with the page's Text, and the page's own controls below it.</summary>
   public class RadPageViewPage : Panel
   {
      private readonly Button _header = new Button();
      private bool _contentVisible = true;
      private int _expandedHeight;

      public RadPageViewPage()
      {
         _header.FlatStyle = FlatStyle.Flat;
         _header.TextAlign = ContentAlignment.MiddleLeft;
         _header.Height = 26;
         _header.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
         _header.Click += delegate { IsContentVisible = !IsContentVisible; };
         Controls.Add(_header);
         Padding = new Padding(0, _header.Height, 0, 0);
      }

      public override string Text
      {
         get { return base.Text; }
         set
         {
            base.Text = value;
            _header.Text = value;
         }
      }

      internal Font HeaderFont
      {
         set
         {
            _header.Font = value;
            _header.Height = Math.Max(26, value.Height + 8);
            Padding = new Padding(0, _header.Height, 0, 0);
         }
      }

      /// <summary>Collapsing keeps only the header; expanding brings back the height the page had.</summary>
      public bool IsContentVisible
      {
         get { return _contentVisible; }
         set
         {
            if (value == _contentVisible)
               return;
            _contentVisible = value;
            if (value)
               Height = _expandedHeight;
            else
            {
               _expandedHeight = Height;
               Height = _header.Height;
            }
            foreach (Control c in Controls)
               if (c != _header)
                  c.Visible = value;
            RadPageView view = Parent as RadPageView;
            if (view != null)
               view.OnPageToggled(this);
         }
      }

      protected override void OnLayout(LayoutEventArgs levent)
      {
         _header.SetBounds(0, 0, ClientSize.Width, _header.Height);
         base.OnLayout(levent);
      }
   }
}
