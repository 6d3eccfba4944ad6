namespace Sage.Windows.Forms.AOF
{
	/// <summary>
	/// Column names used in list data tables.
	/// </summary>
	internal class Constants
	{
		/// <summary>
		/// Column names every list table must have: Id for values, Description for display text.
		/// </summary>
		public const string ID = "Id";
		public const string DESCRIPTION = "Description";
	}//end class Constants
}//end namespace Sage.Windows.Forms.AOF
