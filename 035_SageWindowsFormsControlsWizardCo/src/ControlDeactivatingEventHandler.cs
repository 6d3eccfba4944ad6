namespace Sage.Windows.Forms.Controls.WizardComponent
{
	using System.ComponentModel;

	/// <summary>
	/// Defines an event when a control is beeing deactivated.
	/// </summary>
	/// <param name="sender">Who invoked the event.</param>
	/// <param name="e">Supplies arguments for generic events.</param>
	public delegate void ControlDeactivatingEventHandler(object sender, CancelEventArgs e);
}
