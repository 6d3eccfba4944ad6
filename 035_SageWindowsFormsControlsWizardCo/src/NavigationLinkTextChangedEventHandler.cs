namespace Sage.Windows.Forms.Controls.WizardComponent
{
	/// <summary>
	/// Defines a deletegated method in case of link text change.
	/// </summary>
	/// <param name="sender">Who invoked the event.</param>
	public delegate void NavigationLinkTextChangedEventHandler(object sender);
}
