using System.ComponentModel;

namespace Sage.Windows.Forms.Controls.WizardComponent
{
	/// <summary>
	/// Defines an event to cancel FrameControl's clicks.
	/// </summary>
	/// <param name="sender">Who invoked the event.</param>
	/// <param name="e">Supplies arguments for generic events.</param>
	public delegate void FrameControlsCancelEventHandler(object sender, CancelEventArgs e);
}
