namespace Sage.Business.CRE
{
	/// <summary>
	/// interface for a section with columns
	/// </summary>
	public interface ISectionWithColumns
	{
		#region void AddColumn(string id, float percentage)
		/// <summary>
		/// adds a column to this section
		/// </summary>
		/// <param name="id">name used to identify this column when writing text</param>
		/// <param name="percentage">percentage representing the number of characters in an entire
		/// page for this column. At least one column must be defined with 100 percent, when the id
		/// parameter is left blank this represents the default column</param>
		void AddColumn(string id, float percentage);

		/// <summary>
		/// adds a column to this section
		/// </summary>
		/// <param name="id">name used to identify this column when writing text</param>
		/// <param name="percentage">percentage representing the number of characters in an entire
		/// page for this column. At least one column must be defined with 100 percent, when the id
		/// parameter is left blank this represents the default column</param>
		/// <param name="format">format to be applied on the column</param>
		void AddColumn(string id, float percentage, JournalStringFormat format);
		#endregion

		/// <summary>
		/// Same collection used by the string and int column indexers, so columns added above are
		/// reachable by id or position.
		/// </summary>
		IColumnCollection Columns{get;}
	}
}
