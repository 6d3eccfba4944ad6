namespace Sage.Business.CRE
{
	/// <summary>
	/// Summary description for IColumnCollection.
	/// </summary>
	public interface IColumnCollection
	{
		#region int Count
		/// <summary>
		/// get count of columns in the collection
		/// </summary>
		int Count
		{
			// Number of columns, usable as the exclusive upper bound for the int indexer.
			get;
		}
		#endregion

		#region IColumn this[string id]
		/// <summary>
		/// get column based on its id
		/// </summary>
		IColumn this[string id]
		{
			// Lookup uses the id given when the column was added.
			get;
		}
		#endregion

		#region IColumn this[int index]
		/// <summary>
		/// get column based on its index
		/// this is a zero based index
		/// </summary>
		IColumn this[int index]
		{
			get;
		}
		#endregion
	}
}
