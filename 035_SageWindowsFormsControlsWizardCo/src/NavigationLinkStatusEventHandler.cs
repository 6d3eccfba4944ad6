namespace Sage.Windows.Forms.Controls.WizardComponent
{
	/// <summary>
	/// Defines a delegated method in case of a link status change.
	/// </summary>
	/// <param name="sender">Who invoked the event.</param>
	public delegate void NavigationLinkStatusEventHandler(object sender);
}
