namespace Sage.UI.AppShell
{
	/// <summary>
	/// A running AppShell (desktop) instance as the programs it hosts see it: its ID, and the data
	/// it shares under names that begin with that ID (DataFolder, UserID, Password, ...).
	/// </summary>
	public interface IAppShell
	{
		string ID { get; }

		GlobalDataStore GlobalDataStore { get; }
	}
}
