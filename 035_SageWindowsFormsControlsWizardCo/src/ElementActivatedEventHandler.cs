namespace Sage.Windows.Forms.Controls.WizardComponent
{
	/// <summary>
	/// Defines an event to handle ElementActivation.
	/// </summary>
	/// <param name="nElementIndex">New element index activated.</param>
	public delegate void ElementActivatedEventHandler(int nElementIndex);
}
