namespace Sage.Windows.Forms.Controls.WizardComponent
{
	using System;

	/// <summary>
	/// Defines an event to handle command Button click.
	/// </summary>
	/// <param name="sender">Who invoked the event.</param>
	/// <param name="e">Supplies arguments for generic events.</param>
	public delegate void WizardCommandButtonsEventHandler(object sender, EventArgs e);
}
