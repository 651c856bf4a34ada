/*
 * Provides Windows Forms design-time support for a wizard control and its pages. WizardDesigner is
 * attached to a WizardControl in Initialize. It supplies verbs for adding and removing pages,
 * accepts only WizardPage children, and routes designer mouse clicks on the Next and Back buttons
 * to the control so pages can be flipped at design time. Page edits run inside a designer
 * transaction, bracketed by component-changing and component-changed notices, so the host can
 * record them as one undoable step. WizardPageDesigner locks each page in place and offers its own
 * removal verb.
 */
namespace Wizard.Design
{
	using System;
	using System.ComponentModel.Design;
	using System.Drawing;
	using System.Windows.Forms.Design;
	using System.Collections;
	using System.ComponentModel;
	using System.Windows.Forms;

	internal class WizardDesigner : ParentControlDesigner
	{
		/// <summary>
		/// Set in Initialize; Verbs, AssociatedComponents and every page handler read it, so they
		/// rely on Initialize having succeeded first.
		/// </summary>
		private WizardControl _wizardControl;
		private DesignerVerbCollection _verbs;
		/// <summary>
		/// Page-selection state seen at the previous selection change, used to redraw once when the
		/// selection leaves all pages.
		/// </summary>
		private bool _pageWasSelected;
		public WizardDesigner()
		{
			_verbs = new DesignerVerbCollection();
		}

		/// <summary>
		/// Cleared only while OnPaintAdornments runs, so DrawGrid reports false during that pass.
		/// </summary>
		private bool _allowGrid = true;

		protected override bool DrawGrid
		{
			get { return base.DrawGrid && _allowGrid; }
		}

		public override DesignerVerbCollection Verbs
		{
			get
			{
				// Index 1 is the remove verb because Initialize adds Add, Remove and About in that
				// order; reordering those Adds would toggle the wrong verb.
				if (_wizardControl.Pages.Count == 0)
				{
					_verbs[1].Enabled = false;
				}
				else
				{
					_verbs[1].Enabled = true;
				}
				return _verbs;
			}
		}

		public override System.Collections.ICollection AssociatedComponents
		{
			get
			{
				// Returning the pages tells the designer they belong with the wizard, so
				// operations such as copying the wizard include them.
				return _wizardControl.Pages;
			}
		}

		/// <summary>
		/// Subscribes to selection changes, keeps the component and builds the verbs; an exception
		/// is shown in a message box instead of propagating, which can leave _wizardControl unset.
		/// </summary>
		public override void Initialize(IComponent component)
		{
			base.Initialize(component);
			try
			{
                ISelectionService selectionService =
                    (ISelectionService)GetService(typeof(ISelectionService));
                selectionService.SelectionChanged += new EventHandler(this.OnServiceSelectionChange);

                _wizardControl = (WizardControl)component;

				_verbs.Add(new DesignerVerb("&Add Page",
					new EventHandler(OnAddCommand)));
				_verbs.Add(new DesignerVerb("&Remove Selected Page",
					new EventHandler(OnRemoveCommand)));
				_verbs.Add(new DesignerVerb("&About",
					new EventHandler(OnShowAbout)));
			}
			catch (Exception ex)
			{
                MessageBox.Show(ex.ToString());
			}
		}

		/// <summary>
		/// True only when the screen point, converted with PointToClient, lies over an enabled Next
		/// or Back button; elsewhere the designer keeps the mouse for selecting and dragging.
		/// </summary>
		protected override bool GetHitTest(Point point)
		{
			// Return true to allow mouse click.
			WizardControl wc = this.Control as WizardControl;
			if (wc.buttonNext.Enabled)
			{
				Rectangle rct = wc.buttonNext.ClientRectangle;
				if (rct.Contains(wc.buttonNext.PointToClient(point)))
					return true;
			}

			if (wc.buttonBack.Enabled)
			{
				if (wc.buttonBack.ClientRectangle.Contains(wc.buttonBack.PointToClient(point)))
					return true;
			}
			return false;
		}


		/// <summary>
		/// Only WizardPage instances may be dropped into or parented by the wizard.
		/// </summary>
		public override bool CanParent(Control control)
		{
			if (control is WizardPage)
				return true;
			else
				return false;
		}

		/// <summary>
		/// Same rule at the designer level: only children whose designer is a WizardPageDesigner
		/// are accepted.
		/// </summary>
		public override bool CanParent(ControlDesigner controlDesigner)
		{
			if (controlDesigner is WizardPageDesigner)
				return true;
			else
				return false;
		}

		protected override void OnPaintAdornments(PaintEventArgs pe)
		{
			// Because DrawGrid is false during the base call, no grid is painted in this pass; it
			// is turned back on afterwards.
			_allowGrid = false;
			base.OnPaintAdornments(pe);
			_allowGrid = true;
		}

		protected override void WndProc(ref Message msg)
		{
			// Intercepts the two checked mouse message codes only while a WizardControl is the
			// primary selection; all other messages go to the base designer.
			if (msg.Msg == 0x201 || msg.Msg == 0x203)
			{
				ISelectionService selectionService =
					(ISelectionService)this.GetService(typeof(ISelectionService));
				if (selectionService.PrimarySelection is WizardControl)
				{
					WizardControl wc = (WizardControl)selectionService.PrimarySelection;
					// LParam packs the point: the low 16 bits are x and the high 16 bits y, each
					// cast to short so negative values keep their sign; e.g. 0x00140030 gives
					// x=48, y=20.
					short x = (short)((int)msg.LParam & 0xFFFF);
					short y = (short)(((int)msg.LParam & -65536) >> 16);
					Point clickPoint = new Point(x, y);

					// Matching the message window to a button handle means the point is already in
					// that button's own client coordinates.
					if (msg.HWnd == wc.buttonNext.Handle)
					{
						if (wc.buttonNext.Enabled)
						{
							Rectangle rct = wc.buttonNext.ClientRectangle;
							if (rct.Contains(clickPoint))
							{
								wc.Next();
								return;
							}
						}
					}

					if (msg.HWnd == wc.buttonBack.Handle)
					{
						if (wc.buttonBack.Enabled)
						{
							if (wc.buttonBack.ClientRectangle.Contains(clickPoint))
							{
								wc.Back();
								return;
							}
						}
					}
					// A click that misses both enabled buttons is consumed here and never reaches
					// base.WndProc.
					return;
				}
			}
			base.WndProc(ref msg);
		}

		/// <summary>
		/// Adds a page inside an "Add Page" transaction, registering it in both Pages and Controls
		/// before activating it.
		/// </summary>
		private void handleAddPage(object sender, EventArgs e)
		{
			WizardControl wz = this.Control as WizardControl;

			IDesignerHost host = (IDesignerHost)GetService(typeof(IDesignerHost));
			IComponentChangeService changeService = (IComponentChangeService)GetService(typeof(IComponentChangeService));

			DesignerTransaction transaction = host.CreateTransaction("Add Page");

			WizardPage page = (WizardPage)host.CreateComponent(typeof(WizardPage));

			changeService.OnComponentChanging(wz, null);
			wz.Pages.Add(page);
			wz.Controls.Add(page);
			wz.ActivatePage(page);

			changeService.OnComponentChanged(wz, null, null, null);
			transaction.Commit();
		}
        
        #region Event Handlers
		
        private void OnServiceSelectionChange(object sender, System.EventArgs e)
            {
			try
			{
				ISelectionService selectionService =
					(ISelectionService)GetService(typeof(ISelectionService));
				if (selectionService == null) return;

				bool pageSelected = false;

				foreach (WizardPage page in _wizardControl.Pages)
				{
					if (selectionService.GetComponentSelected(page))
						pageSelected = true;
				}

				// Redraws whenever a page is selected, and once more when the selection moves from
				// a page to something else; nothing is redrawn while no page is or was selected.
				if (_pageWasSelected != pageSelected || pageSelected == true)
				{
					_pageWasSelected = pageSelected;
					_wizardControl.Invalidate();
				}
			}
			catch (Exception ex)
			{
				throw ex;
			}
		}

		/// <summary>
		/// Creates the page through the host so it is sited on the design surface, gives it a
		/// unique title, adds it to Pages and Controls, activates it and commits; errors are
		/// reported in a message box.
		/// </summary>
		internal void OnAddCommand(object sender, EventArgs e)
		{
			try
			{
				IDesignerHost host =
					(IDesignerHost)GetService(typeof(IDesignerHost));
				IComponentChangeService changeService =
					(IComponentChangeService)GetService(
					typeof(IComponentChangeService));

				//Save a start design time
				DesignerTransaction transaction =
					host.CreateTransaction("Add Page");

				changeService.OnComponentChanging(_wizardControl, null);

				//Create the new WizardPage
				WizardPage wizardPage =
					(WizardPage)host.CreateComponent(typeof(WizardPage));

				//Set the initial text
				string text = "New Page Item ";
				int iNumber = 1;
				// Picks the lowest free number: with "New Page Item 1" and "New Page Item 2"
				// present, iNumber climbs to 3.
				while (ContainsWizardPage(text + iNumber.ToString()))
				{
					// Interlocked.Increment raises iNumber by one on each pass.
					Math.Min(System.Threading.Interlocked.Increment(ref iNumber), iNumber - 1);
				}
				wizardPage.Text = text + iNumber.ToString();

				//Add the WizardPage to the WizardControl
				_wizardControl.Pages.Add(wizardPage);

				_wizardControl.Controls.Add(wizardPage);
				_wizardControl.ActivatePage(wizardPage);

				//Inform of the changes
				changeService.OnComponentChanged(
					_wizardControl, null, null, null);

				//Terminate the transaction.
				transaction.Commit();
				// Passing true also repaints child controls, so the newly activated page is drawn.
				_wizardControl.Invalidate(true);
				
			}
			catch (Exception ex)
			{
                MessageBox.Show(ex.Message, Application.ProductName,
                    MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
			}
		}
		
        /// <summary>
        /// Exact, case-sensitive comparison of page Text; false when no wizard is attached.
        /// </summary>
        private bool ContainsWizardPage(string name)
		{
			if (_wizardControl == null) return false;
			foreach (WizardPage page in _wizardControl.Pages)
			{
				if (page.Text == name) return true;
			}
			return false;
		}

        /// <summary>
        /// Removes the wizard's SelectedPage from Pages, then destroys it through the host inside a
        /// "Delete Item" transaction.
        /// </summary>
        internal void OnRemoveCommand(object sender, EventArgs e)
		{
			try
			{
				IDesignerHost host =
					(IDesignerHost)GetService(typeof(IDesignerHost));
				IComponentChangeService changeService =
					(IComponentChangeService)GetService(
					typeof(IComponentChangeService));
				ISelectionService selSvc = (ISelectionService)base.GetService(typeof(ISelectionService));

				// Get the active page.
				WizardPage wizardPage = _wizardControl.SelectedPage;

				// With no selected page only a message is shown, and no transaction is opened.
				if (wizardPage == null)
				{
					MessageBox.Show("Wizard: OnRemoveCommand: null");
					return;
				}

				// Creates a transaction.
				DesignerTransaction transaction =
					host.CreateTransaction("Delete Item");

				// Prepare for changes.
				changeService.OnComponentChanging(_wizardControl, null);

				//Remove the wizardPage
				_wizardControl.Pages.Remove(wizardPage);

				// Destroy the WizardPage, so that it is removed from
				// the design surface, this needs to happen after
				// the WizardPage has been removed from the
				// control to avoid an exception.
				host.DestroyComponent(wizardPage);

				// Inform of the changes.
				changeService.OnComponentChanged(
					_wizardControl, null, null, null);

				// Terminate the transaction.
				transaction.Commit();
			}
			catch (Exception ex)
			{
				// Chooses the message by whether pages remain, so a failure on an empty wizard
				// reports that instead of the exception text.
				if (_wizardControl.Pages.Count > 0)
					MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK,
						MessageBoxIcon.Asterisk);
				else
					MessageBox.Show("There are no Pages to remove!", Application.ProductName,
                        MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
					
			}
		}

		/// <summary>
		/// Shows a fixed message box; no design state changes.
		/// </summary>
		protected void OnShowAbout(object sender, EventArgs e)
		{
			MessageBox.Show("SELTAZO INEGRAL SOLUTIONS SL");
		}
		#endregion
	}

    internal class WizardPageDesigner : ParentControlDesigner
    {
        public override SelectionRules SelectionRules
        {
            get
            {
                // Visible without any move or size flags, plus Locked, so a page cannot be dragged
                // or resized on the surface.
                return SelectionRules.Visible | SelectionRules.Locked;
            }
        }

        public override DesignerVerbCollection Verbs
        {
            get
            {
                // A new collection is built on every read, holding only the remove verb.
                DesignerVerbCollection verbs = new DesignerVerbCollection();
                verbs.Add(new DesignerVerb("Remove Page",
                    new EventHandler(handleRemovePage)));
                return verbs;
            }
        }

        public WizardPageDesigner()
        {
        }

        private void handleRemovePage(object sender, EventArgs e)
        {
            WizardPage wizardPage = this.Control as WizardPage;

            IDesignerHost host = (IDesignerHost)GetService(typeof(IDesignerHost));
            IComponentChangeService changeService =
                (IComponentChangeService)GetService(
                typeof(IComponentChangeService));

            //Save a start design time
            DesignerTransaction transaction =
                host.CreateTransaction("Remove Page");

            // A page inside a wizard is unhooked from both Pages and Controls, with notices raised
            // on the wizard, before DestroyComponent; any other page is just disposed, with
            // notices raised on the page itself. Both branches commit the same transaction.
            if (wizardPage.Parent is WizardControl)
            {
                WizardControl wizardControl = wizardPage.Parent as WizardControl;

                changeService.OnComponentChanging(wizardControl, null);

                //Remove the wizardPage
                wizardControl.Pages.Remove(wizardPage);
                wizardControl.Controls.Remove(wizardPage);

                // Inform of the changes.
                changeService.OnComponentChanged(
                    wizardControl, null, null, null);


                // Destroy the WizardPage, so that it is removed from
                // the design surface, this needs to happen after
                // the WizardPage has been removed from the
                // control to avoid an exception.
                host.DestroyComponent(wizardPage);
            }
            else
            {
                //Inform of the changes.
                changeService.OnComponentChanging(wizardPage, null);

                wizardPage.Dispose();

                //Inform of the changes.
                changeService.OnComponentChanged(
                    wizardPage, null, null, null);
            }
            // Terminate the transaction.
            transaction.Commit();
        }
    }
}
