namespace Wizard
{
	using System;
	using System.Collections;
	using System.ComponentModel;
	using System.Drawing;
	using System.Windows.Forms;
	using Wizard.Design;

	/// <summary>
	/// Shows one of its pages at a time, with Back and Next buttons to move between them.
	/// </summary>
	[Designer(typeof(WizardDesigner))]
	public class WizardControl : Control
	{
		internal Button buttonBack;
		internal Button buttonNext;
		private WizardPageCollection _pages;
		private WizardPage _selectedPage;

		public WizardControl()
		{
			_pages = new WizardPageCollection(this);
			buttonBack = new Button();
			buttonBack.Text = "< &Back";
			buttonBack.Click += delegate { Back(); };
			buttonNext = new Button();
			buttonNext.Text = "&Next >";
			buttonNext.Click += delegate { Next(); };
			Controls.Add(buttonBack);
			Controls.Add(buttonNext);
			Size = new Size(300, 200);
			UpdateButtons();
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public WizardPageCollection Pages
		{
			get { return _pages; }
		}

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public WizardPage SelectedPage
		{
			get { return _selectedPage; }
		}

		/// <summary>
		/// Shows the page, which must be one of Pages, and hides the others.
		/// </summary>
		public void ActivatePage(WizardPage page)
		{
			if (page != null && !_pages.Contains(page))
				throw new ArgumentException("The page is not in this wizard.", "page");
			_selectedPage = page;
			foreach (WizardPage p in _pages)
				p.Visible = p == page;
			UpdateButtons();
		}

		public void Next()
		{
			int index = _pages.IndexOf(_selectedPage);
			if (index + 1 < _pages.Count)
				ActivatePage(_pages[index + 1]);
		}

		public void Back()
		{
			int index = _pages.IndexOf(_selectedPage);
			if (index > 0)
				ActivatePage(_pages[index - 1]);
		}

		private void UpdateButtons()
		{
			int index = _pages.IndexOf(_selectedPage);
			buttonBack.Enabled = index > 0;
			buttonNext.Enabled = index >= 0 && index + 1 < _pages.Count;
		}

		/// <summary>
		/// The buttons sit in the bottom right corner; the pages fill the space above them.
		/// </summary>
		protected override void OnLayout(LayoutEventArgs levent)
		{
			base.OnLayout(levent);
			Rectangle area = ClientRectangle;
			int top = area.Bottom - buttonNext.Height - 8;
			buttonNext.Location = new Point(area.Right - buttonNext.Width - 8, top + 4);
			buttonBack.Location = new Point(buttonNext.Left - buttonBack.Width - 4, top + 4);
			foreach (WizardPage page in _pages)
				page.Bounds = new Rectangle(area.Left, area.Top, area.Width, Math.Max(0, top - area.Top));
		}

		internal void OnPageAdded(WizardPage page)
		{
			Controls.Add(page);
			if (_selectedPage == null)
				ActivatePage(page);
			else
			{
				page.Visible = false;
				UpdateButtons();
			}
			PerformLayout();
		}

		/// <summary>
		/// A removed page leaves the control; when it was the selected one, the page that took its
		/// place, or else the one before it, is shown.
		/// </summary>
		internal void OnPageRemoved(WizardPage page, int index)
		{
			Controls.Remove(page);
			if (page == _selectedPage)
				ActivatePage(_pages.Count == 0 ? null : _pages[Math.Min(index, _pages.Count - 1)]);
			else
				UpdateButtons();
		}
	}

	/// <summary>
	/// The pages of a WizardControl, in order; adding or removing a page adds it to or removes it
	/// from the control.
	/// </summary>
	public class WizardPageCollection : CollectionBase
	{
		private WizardControl _owner;

		internal WizardPageCollection(WizardControl owner)
		{
			_owner = owner;
		}

		public WizardPage this[int index]
		{
			get { return (WizardPage)List[index]; }
		}

		public int Add(WizardPage page)
		{
			return List.Add(page);
		}

		public void Remove(WizardPage page)
		{
			List.Remove(page);
		}

		public bool Contains(WizardPage page)
		{
			return List.Contains(page);
		}

		public int IndexOf(WizardPage page)
		{
			return List.IndexOf(page);
		}

		protected override void OnInsertComplete(int index, object value)
		{
			_owner.OnPageAdded((WizardPage)value);
		}

		protected override void OnRemoveComplete(int index, object value)
		{
			_owner.OnPageRemoved((WizardPage)value, index);
		}
	}
}
