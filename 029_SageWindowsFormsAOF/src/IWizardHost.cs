namespace Sage.Windows.Forms.AOF
{
	using System;

	/// <summary>
	/// IWizardHost interface - Contracts with it's Page instances
	/// </summary>
	public interface IWizardHost
	{
		/// <summary>
		/// Adds the wizard page to the wizard frame
		/// </summary>
		/// <param name="page">The handle to that page</param>
		int			AddPage(IWizardPage page);

		/// <summary>
		/// Removes wizard page from host
		/// </summary>
		/// <param name="page">The page to remove</param>
		void		RemovePage(IWizardPage page);

		/// <summary>
		/// Finds wizard page in stack
		/// </summary>
		/// <param name="name">The page name of the thing to fetch</param>
		/// <returns>
		/// Index to the page, or -1 if not found.
		/// </returns>
		int			FindPage(string name);

		/// <summary>
		/// Element array ([]) to access the pages in the 
		/// wizard frame host.
		/// </summary>
		IWizardPage		this[int index] { get; set; }

		/// <summary>
		/// Allows the Page to pass data to the wizard 
		/// frame.
		/// </summary>
		/// <param name="name">The name of the property desired</param>
		/// <param name="property">The actual proporty value itself</param>
		void		SetProperty(string name, object property);

		/// <summary>
		/// Allows the Page to remove data that is no longer 
		/// needed, or has changed default type.
		/// </summary>
		/// <param name="name">The name of the property desired</param>
		void		RemoveProperty(string name);

		/// <summary>
		/// Retrieves data from the wizard frame base    
		/// </summary>
		/// <param name="name">The name of the property desired</param>
		object		GetProperty(string name);
	} 
}
