// Plays the Windows Forms designer's part for the wizard: a DesignSurface holds a form with a
// WizardControl, and the buttons on top run the verbs of the wizard's designer and of the
// selected page's designer.
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;
using Wizard;

static class Program
{
	static DesignSurface surface;
	static IDesignerHost host;
	static WizardControl wizard;
	static FlowLayoutPanel verbBar;
	static Label status;

	[STAThread]
	static void Main()
	{
		Application.EnableVisualStyles();
		surface = new DesignSurface();
		surface.BeginLoad(typeof(Form));
		host = (IDesignerHost)surface.GetService(typeof(IDesignerHost));
		Form designed = (Form)host.RootComponent;
		designed.Text = "Designed form";
		designed.Size = new System.Drawing.Size(420, 300);
		wizard = (WizardControl)host.CreateComponent(typeof(WizardControl));
		wizard.SetBounds(10, 10, 380, 230);
		designed.Controls.Add(wizard);

		Form window = new Form();
		window.Text = "Wizard designer";
		window.Size = new System.Drawing.Size(560, 420);
		Control view = (Control)surface.View;
		view.Dock = DockStyle.Fill;
		window.Controls.Add(view);
		verbBar = new FlowLayoutPanel();
		verbBar.Dock = DockStyle.Top;
		verbBar.Height = 34;
		window.Controls.Add(verbBar);
		status = new Label();
		status.Dock = DockStyle.Bottom;
		window.Controls.Add(status);

		ISelectionService selection = (ISelectionService)surface.GetService(typeof(ISelectionService));
		selection.SelectionChanged += delegate { Refresh(); };
		IComponentChangeService changes = (IComponentChangeService)surface.GetService(typeof(IComponentChangeService));
		changes.ComponentChanged += delegate { Refresh(); };
		selection.SetSelectedComponents(new object[] { wizard });
		Refresh();
		Application.Idle += delegate { ShowPages(); };
		Application.Run(window);
	}

	// Rebuilds the verb buttons: the wizard's, then those of the selected page, if any.
	static void Refresh()
	{
		verbBar.Controls.Clear();
		AddVerbs(wizard);
		ISelectionService selection = (ISelectionService)surface.GetService(typeof(ISelectionService));
		if (selection.PrimarySelection is WizardPage)
			AddVerbs((IComponent)selection.PrimarySelection);
	}

	// The status line lists the pages, the selected one in brackets.
	static void ShowPages()
	{
		string pages = "";
		foreach (WizardPage page in wizard.Pages)
			pages += (page == wizard.SelectedPage ? " [" + page.Text + "]" : " " + page.Text);
		pages = "Pages:" + (pages == "" ? " none" : pages);
		if (status.Text != pages)
			status.Text = pages;
	}

	static void AddVerbs(IComponent component)
	{
		foreach (DesignerVerb verb in host.GetDesigner(component).Verbs)
		{
			DesignerVerb v = verb;
			Button button = new Button();
			button.Text = v.Text.Replace("&", "");
			button.AutoSize = true;
			button.Enabled = v.Enabled;
			button.Click += delegate { v.Invoke(); Refresh(); };
			verbBar.Controls.Add(button);
		}
	}
}
