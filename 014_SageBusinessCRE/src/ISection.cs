using Sage.Diagnostics;

namespace Sage.Business.CRE
{
	/// <summary>
	/// interface for a section of a document
	/// </summary>
	public interface ISection
	{
		#region IColumnCollection Columns
		/// <summary>
		/// get the columns in this section
		/// </summary>
		IColumnCollection Columns{get;}
		#endregion
		
		#region int GetRowCount()
		/// <summary>
		/// get the number of rows in this section
		/// </summary>
		/// <returns>integer representing the count of rows</returns>
		int GetRowCount();
		#endregion
	}
}
