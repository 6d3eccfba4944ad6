namespace Sage.Windows.Forms.Controls.WizardComponent
{
	/// <summary>
	/// Defines a delaged method to call when an element activation failed.
	/// </summary>
	/// <param name="elementIndex">Element index whose activation failed.</param>
	public delegate void ElementActivationFailedEventHandler(int elementIndex);
}
