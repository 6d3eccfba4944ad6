namespace Sage.Business.CRE
{
	/// <summary>
	/// Format of a journal string (heading, title, line or column text). The journal writes every
	/// string as plain text, so no setting is read from it; null means the default format.
	/// </summary>
	public class JournalStringFormat
	{
	}
}
