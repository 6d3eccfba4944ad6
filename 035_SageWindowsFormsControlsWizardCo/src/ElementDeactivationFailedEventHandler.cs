namespace Sage.Windows.Forms.Controls.WizardComponent
{
	/// <summary>
	/// Defines a delegated method when failing to deactivating a requested element.
	/// </summary>
	/// <param name="elementIndex">Index element whose deactivation failed.</param>
	public delegate void ElementDeactivationFailedEventHandler(int elementIndex);
}
