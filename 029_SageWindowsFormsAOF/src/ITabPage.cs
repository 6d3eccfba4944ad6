namespace Sage.Windows.Forms.AOF
{
	using System.Windows.Forms;

	/// <summary>
	/// ITabPage interface
	/// </summary>
	public interface ITabPage
	{
		/// <summary>
		/// Setups the concrete control match, initializes
		/// any working set data that is needed for the TabPage 
		/// to display and initialize.
		/// </summary>
		/// <param name="host">The handle to the owner container</param>
		/// <param name="data">The initial property that this TabPage accepts in WS</param>
		void		Initialize(ITabHost host, object data);

		/// <summary>
		/// Displaying the actual TabPage
		/// </summary>
		void		DisplayingPage();

		/// <summary>
		/// Leaving the display of the TabPage
		/// </summary>
		void		HidingPage();
		
		/// <summary>
		/// The actual concrete Control (page content)
		/// </summary>
		/// <returns></returns>
		Control		GetControl();
	}
}
