/*
 * Enums for how far grid clipboard use reaches and which help format column help uses.
 */
namespace Sage.Windows.Forms.AOF
{
	public enum ClipboardEnabledOptions
	{
		Enabled,
		CurrentCellOnly,
		Disabled,
	}

	public enum ColumnHelpType
	{
		HTMLHelp,
		WinHelp,
	}
}
