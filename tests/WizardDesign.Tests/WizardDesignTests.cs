/*
 * Tests WizardControl in two settings: inside a design surface, through the verbs its designer and
 * its pages' designers offer, and at run time on an ordinary form. xUnit builds a fresh instance
 * per test, so each test gets its own surface, host and wizard from the constructor and loses them
 * in Dispose. Pages are added through the designer's first verb so that they are created as
 * components of the host's container. Removal is checked against the wizard's Pages, its Controls
 * and that container.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Linq;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using Wizard;
using Xunit;

namespace WizardDesign.Tests
{
	// The designer host's part is played by a DesignSurface with a form as its root. No test runs
	// the About verb, or removes with no page selected: both show a modal message box.
	public class WizardDesignTests : IDisposable
	{
		readonly DesignSurface surface = new DesignSurface ();
		readonly IDesignerHost host;
		readonly WizardControl wizard;

		public WizardDesignTests ()
		{
			// Loading the surface with the Form type makes a form the root component that the
			// wizard is placed on.
			surface.BeginLoad (typeof (Form));
			host = (IDesignerHost) surface.GetService (typeof (IDesignerHost));
			// Creating the wizard through the host sites it and attaches its designer, which the
			// Verbs property depends on.
			wizard = (WizardControl) host.CreateComponent (typeof (WizardControl));
			((Form) host.RootComponent).Controls.Add (wizard);
			((Control) surface.View).CreateControl ();
		}

		public void Dispose ()
		{
			surface.Dispose ();
		}

		/// <summary>
		/// Verbs[0] adds a page and Verbs[1] removes the selected page; the tests rely on this
		/// order.
		/// </summary>
		DesignerVerbCollection Verbs => host.GetDesigner (wizard).Verbs;

		/// <summary>
		/// Returns every page in collection order, including any that existed before the call.
		/// </summary>
		WizardPage[] AddPages (int count)
		{
			for (int i = 0; i < count; i++)
				Verbs[0].Invoke ();
			return wizard.Pages.Cast<WizardPage> ().ToArray ();
		}

		/// <summary>
		/// Single throws unless exactly one button's text contains the given word, so "Back" and
		/// "Next" must each match one button.
		/// </summary>
		static Button WizardButton (WizardControl wizard, string text)
		{
			return wizard.Controls.OfType<Button> ().Single (b => b.Text.Contains (text));
		}

		[Fact]
		public void AddPageVerbAddsNumberedPagesAndShowsTheNewest ()
		{
			WizardPage[] pages = AddPages (2);
			Assert.Equal (new[] { "New Page Item 1", "New Page Item 2" }, pages.Select (p => p.Text));
			Assert.Same (pages[1], wizard.SelectedPage);
			Assert.True (pages[1].Visible);
			Assert.False (pages[0].Visible);
			Assert.All (pages, p => Assert.Same (wizard, p.Parent));
			Assert.All (pages, p => Assert.Contains (p, host.Container.Components.Cast<IComponent> ()));
		}

		[Fact]
		public void AddPageTakesTheLowestFreeNumber ()
		{
			AddPages (3);
			// Pages are numbered 1 to 3; selecting page 1 and removing it frees number 1. The next
			// add reuses that number even though 2 and 3 are taken, and the new page goes to the
			// end.
			wizard.ActivatePage (wizard.Pages[0]);
			Verbs[1].Invoke ();
			Verbs[0].Invoke ();
			Assert.Equal (new[] { "New Page Item 2", "New Page Item 3", "New Page Item 1" },
				wizard.Pages.Cast<WizardPage> ().Select (p => p.Text));
		}

		[Fact]
		public void RemoveVerbIsDisabledWithoutPagesAndRemovesTheSelectedPage ()
		{
			Assert.False (Verbs[1].Enabled);
			WizardPage[] pages = AddPages (2);
			Assert.True (Verbs[1].Enabled);
			// Moves the selection from the newest page back to the first, so the remove verb takes
			// pages[0].
			wizard.Back ();
			Verbs[1].Invoke ();
			Assert.Equal (new[] { pages[1] }, wizard.Pages.Cast<WizardPage> ());
			Assert.Null (pages[0].Parent);
			Assert.DoesNotContain (pages[0], host.Container.Components.Cast<IComponent> ());
			Assert.Same (pages[1], wizard.SelectedPage);
			Assert.True (pages[1].Visible);
		}

		[Fact]
		public void PageRemovePageVerbRemovesThatPage ()
		{
			WizardPage[] pages = AddPages (2);
			// A page's designer offers exactly one verb.
			DesignerVerb remove = host.GetDesigner (pages[1]).Verbs.Cast<DesignerVerb> ().Single ();
			Assert.Equal ("Remove Page", remove.Text);
			remove.Invoke ();
			Assert.Equal (new[] { pages[0] }, wizard.Pages.Cast<WizardPage> ());
			Assert.DoesNotContain (pages[1], wizard.Controls.Cast<Control> ());
			Assert.DoesNotContain (pages[1], host.Container.Components.Cast<IComponent> ());
			Assert.Same (pages[0], wizard.SelectedPage);
		}

		[Fact]
		public void OnlyPagesMayBeParented ()
		{
			var designer = (ParentControlDesigner) host.GetDesigner (wizard);
			// CanParent is checked both with a bare control and with a control's designer; only
			// WizardPage passes either way.
			Assert.True (designer.CanParent (new WizardPage ()));
			Assert.False (designer.CanParent (new Button ()));
			WizardPage page = AddPages (1)[0];
			var button = (Button) host.CreateComponent (typeof (Button));
			Assert.True (designer.CanParent ((ControlDesigner) host.GetDesigner (page)));
			Assert.False (designer.CanParent ((ControlDesigner) host.GetDesigner (button)));
		}

		// A left click that the designer gets on an enabled Back or Next button, while the wizard
		// is selected, moves the page; a click on a disabled button does nothing.
		[Fact]
		public void DesignTimeClicksOnNextAndBackMoveTheSelectedPage ()
		{
			WizardPage[] pages = AddPages (3);
			var selection = (ISelectionService) surface.GetService (typeof (ISelectionService));
			// Design-time clicks are acted on only while the wizard itself is selected.
			selection.SetSelectedComponents (new object[] { wizard });
			Action<string> click = text => {
				// The message is fed to the wizard's window target, not to the button, so the
				// designer handles it.
				Message m = Message.Create (WizardButton (wizard, text).Handle, 0x201, IntPtr.Zero, (IntPtr) 0x00050005);
				wizard.WindowTarget.OnMessage (ref m);
			};
			// AddPages left the third page selected, so Next is disabled and this click changes
			// nothing.
			click ("Next");
			Assert.Same (pages[2], wizard.SelectedPage);
			click ("Back");
			click ("Back");
			Assert.Same (pages[0], wizard.SelectedPage);
			// On the first page Back is disabled, so the selection stays.
			click ("Back");
			Assert.Same (pages[0], wizard.SelectedPage);
			click ("Next");
			Assert.Same (pages[1], wizard.SelectedPage);
		}

		[Fact]
		public void RunTimeWizardShowsOnePageAndItsButtonsMoveBetweenPages ()
		{
			using (Form form = new Form ()) {
				var runWizard = new WizardControl ();
				form.Controls.Add (runWizard);
				WizardPage[] pages = { new WizardPage (), new WizardPage (), new WizardPage () };
				foreach (WizardPage page in pages)
					runWizard.Pages.Add (page);
				// Showing the form creates the handles; with no selection made, the first page is
				// active.
				form.Show ();
				Button back = WizardButton (runWizard, "Back"), next = WizardButton (runWizard, "Next");
				Assert.Same (pages[0], runWizard.SelectedPage);
				Assert.False (back.Enabled);
				next.PerformClick ();
				next.PerformClick ();
				Assert.Same (pages[2], runWizard.SelectedPage);
				// Only the selected page is visible; the others stay hidden.
				Assert.Equal (new[] { false, false, true }, pages.Select (p => p.Visible));
				Assert.False (next.Enabled);
				back.PerformClick ();
				Assert.Same (pages[1], runWizard.SelectedPage);
				// The page area ends above the button row, so pages never overlap the Back and
				// Next buttons.
				Assert.True (pages[1].Bounds.Bottom <= back.Top);

				// Removing the selected page shows the one that took its place, or the one before.
				runWizard.Pages.Remove (pages[1]);
				// pages[2] moved into the removed page's index, so it becomes selected.
				Assert.Same (pages[2], runWizard.SelectedPage);
				runWizard.Pages.Remove (pages[2]);
				// pages[2] was last, so the one before it, pages[0], is selected.
				Assert.Same (pages[0], runWizard.SelectedPage);
				Assert.True (pages[0].Visible);
				// Activating a page that is no longer in Pages throws.
				Assert.Throws<ArgumentException> (() => runWizard.ActivatePage (pages[2]));
			}
		}
	}
}
