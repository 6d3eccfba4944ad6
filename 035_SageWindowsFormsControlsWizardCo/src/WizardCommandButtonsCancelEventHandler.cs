namespace Sage.Windows.Forms.Controls.WizardComponent
{
	using System.ComponentModel;

	/// <summary>
	/// Defines an event to cancel navigation buttons click.
	/// </summary>
	/// <param name="sender">Who invoked the event.</param>
	/// <param name="e">Supplies arguments for generic events.</param>
	public delegate void WizardCommandButtonsCancelEventHandler(object sender, CancelEventArgs e);
}
