namespace Sage.Business.CRE
{
	/// <summary>
	/// Summary description for IColumn.
	/// </summary>
	public interface IColumn
	{
		/// <summary>
		/// set heading. 
		/// </summary>
		/// <param name="heading">heading text</param>
		/// <param name="setContinueHeading">
		/// if true heading is added to subsequent pages and this same heading is used for continuation
		/// if false heading is added to the current page only
		/// </param>
		void SetHeading(string heading, bool setContinueHeading);

		/// <summary>
		/// set heading. 
		/// </summary>
		/// <param name="heading">heading text</param>
		/// <param name="setContinueHeading">
		/// if true heading is added to subsequent pages and this same heading is used for continuation
		/// if false heading is added to the current page only
		/// </param>
		/// <param name="format">format to apply to the heading</param>
		void SetHeading(string heading, bool setContinueHeading, JournalStringFormat format);

		/// <summary>
		/// set continue heading for all pages
		/// this same heading is used for continue heading and will be added only when
		/// the table spans on multiple pages
		/// </summary>
		/// <param name="heading">heading text to continue</param>
		void SetContinueHeading(string heading);
		
		/// <summary>
		/// set continue heading for all pages
		/// this same heading is used for continue heading and will be added only when
		/// the table spans on multiple pages
		/// </summary>
		/// <param name="heading">heading text to continue</param>
		/// <param name="format">format to apply to the heading</param>
		void SetContinueHeading(string heading, JournalStringFormat format);

		/// <summary>
		/// add text to this column
		/// </summary>
		/// <param name="text">text to add</param>
		void AddText(string text);

		/// <summary>
		/// add text to this column
		/// </summary>
		/// <param name="text">text to add</param>
		/// <param name="format">format to apply to the text</param>
		void AddText(string text, JournalStringFormat format);
		
		/// <summary>
		/// insert text at the specified position
		/// </summary>
		/// <param name="index">index in the collection where to insert
		/// this is a zero based index</param>
		/// <param name="text">text to insert</param>
		void InsertText(int index, string text);
		
		/// <summary>
		/// insert text at the specified position
		/// </summary>
		/// <param name="index">index in the collection where to insert
		/// this is a zero based index</param>
		/// <param name="text">text to insert</param>
		/// <param name="format">format to apply to the text</param>
		void InsertText(int index, string text, JournalStringFormat format);
	}
}
