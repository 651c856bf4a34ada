namespace Wizard
{
	using System.ComponentModel;
	using System.Windows.Forms;
	using Wizard.Design;

	/// <summary>
	/// One page of a WizardControl; its Text names it.
	/// </summary>
	[Designer(typeof(WizardPageDesigner))]
	public class WizardPage : Panel
	{
	}
}
