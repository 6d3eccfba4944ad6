/*
 * Holds string constants naming properties for column lists and find, replace, search, match and
 * look-in text.
 */
namespace Sage.Windows.Forms.AOF
{
	internal class CommonPropertyNames
	{
		public const string ColumnNames = "ColumnNames";
		public const string FindText = "FindText";
		public const string ReplaceText = "ReplaceText";
		public const string CurrentColumnName = "CurrentColumnName";
		public const string SearchText = "SearchText";
		public const string MatchText = "MatchText";
		public const string LookInText = "LookInText";
	}
}
