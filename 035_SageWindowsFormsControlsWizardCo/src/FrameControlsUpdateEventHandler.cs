namespace Sage.Windows.Forms.Controls.WizardComponent
{
	/// <summary>
	/// Defines a delegated methonod to update FrameControl's information.
	/// </summary>
	public delegate void FrameControlsUpdateEventHandler();
}
