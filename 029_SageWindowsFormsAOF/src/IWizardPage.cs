namespace Sage.Windows.Forms.AOF
{
	using System.Windows.Forms;

	// Package enumeration PageDisplayDirection - for DisplayingPage
	public enum PageDisplayDirection {BACK = 0, NEXT = 1} 

	/// <summary>
	/// IWizardPage interface - Your GUI Page Window MUST
	/// support this feature in order to be used in the 
	/// Wizard framework.
	/// </summary>
	public interface IWizardPage
	{
		/// <summary>
		/// Provide the actual user control aspect of the page.
		/// </summary>
		/// <returns>
		/// The UserControl itself to be embedded in page.
		/// </returns>
		UserControl		GetControl();
     
		/// <summary>
		/// Implement this routine for NEXT button controller.
        /// It returns the page that the NEXT button
        /// should go to. Useful if logic determines, and
        /// hence can override the "plannednext" page.
        /// </summary>
        /// <remarks>
        /// <para>
        /// This is called when the Next() call is made.
        /// </para>
		/// </remarks>
		/// <param name="host">The host control that keeps current state</param>
		/// <param name="plannednext">The "next" page that was planned by the host</param>
		/// <returns>
		/// The index of the next page
		/// </returns>
		int			Next(IWizardHost host, int plannednext);


		/// <summary>
		/// Implement this routine for BACK button controller (is called when the Back button
		/// has been hit). Useful if logic determines, and
		/// hence can override the "plannedback" page.
		/// </summary>
        /// <remarks>
        /// <para>
        /// This is called when the Back() call is made.
        /// </para>
		/// </remarks>
		/// <param name="host">The host control that keeps current state</param>
		/// <param name="plannedback">The "back" page that was planned by the host</param>
		/// <returns>
		/// The index of the previous page
		/// </returns>
		int			Back(IWizardHost host, int plannedback);


		/// <summary>
		/// Called by the wizard frame and provides the current WizardFrame window
		/// handle, and a direction that the page is being displayed.
		/// </summary>
		/// <param name="host">The host control that keeps current state</param>
		/// <param name="direction">The direction element specifies the enumeration published</param>
		void 	DisplayingPage(IWizardHost host, PageDisplayDirection direction);


		/// <summary>
		/// Provides a page name property for the framework to use.
		/// Each IWizardPage must deliver a page name in order to
		/// navigate and provide for flexable save structing of the
		/// pages
		/// </summary>
		string	PageName { get; }
	} 
}
