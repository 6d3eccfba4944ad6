namespace Sage.Windows.Forms.AOF
{
	using System.Windows.Forms;

	/// <summary>
	/// The Windows Form control that will bite over underlying ITabPages.
	/// </summary>
	public interface ITabHost
	{
		/// <summary>
		/// Named values let pages share data through the host without knowing one another's types.
		/// </summary>
		void	SetProperty(string name, object property);
		/// <summary>
		/// The value comes back as object and must be cast by the caller.
		/// </summary>
		object	GetProperty(string name);
		/// <summary>
		/// Adds the specified TabPage instance
		/// </summary>
		/// <param name="title">The title of the Tab</param>
		/// <param name="page">The TabPage instance</param>
		void	AddPage(string title, ITabPage page);

		/// <summary>
		/// Displays TabPage by title specifed
		/// </summary>
		/// <param name="title">The title of the tab page</param>
		void	Display(string title);
	}
}
