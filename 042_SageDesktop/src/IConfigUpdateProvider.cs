namespace Sage.Desktop
{
	/// <summary>
	/// Migrates the desktop's task configuration XML to the current release.
	/// </summary>
	public interface IConfigUpdateProvider
	{
		/// <summary>
		/// Updates the configuration; true when it changed, and UpdatedConfig then holds the new XML.
		/// </summary>
		bool Update(string configXml);

		string UpdatedConfig { get; }
	}
}
