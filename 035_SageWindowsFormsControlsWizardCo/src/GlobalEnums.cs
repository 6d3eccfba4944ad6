namespace Sage.Windows.Forms.Controls.WizardComponent.GlobalEnums
{
	/// <summary>
	/// Whether a wizard element takes part: Enable, a page navigation stops at; Inactive, made
	/// and linked in the navigation bar, but passed over and its link disabled; NotAvailable, not
	/// made at all. Active is the archive wizard's name for Enable.
	/// </summary>
	public enum ActiveElementEnum
	{
		Enable,
		Inactive,
		NotAvailable,
		Active = Enable
	}
}
