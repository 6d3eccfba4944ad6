namespace Sage.Business.CRE
{
	/// <summary>
	/// interface for a section with lines
	/// </summary>
	public interface ISectionWithLines
	{
		#region void AddLine(string line)
		/// <summary>
		/// add a line to the end of the section
		/// </summary>
		/// <param name="line">line to add</param>
		void AddLine(string line);

		/// <summary>
		/// add a line to the end of the section
		/// </summary>
		/// <param name="line">line to add</param>
		/// <param name="format">format to apply to the added line</param>
		void AddLine(string line, JournalStringFormat format);
		#endregion

		#region void InsertLine(int index, string line)
		/// <summary>
		/// insert a line at the specified position
		/// </summary>
		/// <param name="index">index where to insert the line</param>
		/// <param name="line">line to insert</param>
		void InsertLine(int index, string line);
		
		/// <summary>
		/// insert a line at the specified position
		/// </summary>
		/// <param name="index">index where to insert the line</param>
		/// <param name="line">line to insert</param>
		/// <param name="format">format to apply to the inserted line</param>
		void InsertLine(int index, string line, JournalStringFormat format);
		#endregion

		#region void AddBlankLine()
		/// <summary>
		/// add a blank line at the end of the section
		/// </summary>
		void AddBlankLine();
		#endregion

		#region void InsertBlankLine(int index)
		/// <summary>
		/// insert a blank line at the specified position
		/// </summary>
		/// <param name="index">index where to insert the blank line</param>
		void InsertBlankLine(int index);
		#endregion

		#region void SetTitle(string title, bool setContinueTitle)
		/// <summary>
		/// adds a title to the top of the section
		/// </summary>
		/// <param name="title">title line</param>
		/// <param name="setContinueTitle">
		/// if true title is added to subsequent pages and this same title is used for continuation
		/// if false title is added to the current page only
		/// </param>
		void SetTitle(string title, bool setContinueTitle);

		/// <summary>
		/// adds a title to the top of the section
		/// </summary>
		/// <param name="title">title line</param>
		/// <param name="setContinueTitle">
		/// if true title is added to subsequent pages and this same title is used for continuation
		/// if false title is added to the current page only
		/// </param>
		/// <param name="format">format to apply to the title</param>
		void SetTitle(string title, bool setContinueTitle, JournalStringFormat format);
		#endregion

		#region void SetContinueTitle(string title)
		/// <summary>
		/// add continuation line to the top of the section
		/// </summary>
		/// <param name="title">title line to continue</param>
		void SetContinueTitle(string title);
		
		/// <summary>
		/// add continuation line to the top of the section
		/// </summary>
		/// <param name="title">title line to continue</param>
		/// <param name="format">format to apply to the title</param>
		void SetContinueTitle(string title, JournalStringFormat format);
		#endregion
	}
}
