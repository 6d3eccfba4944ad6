using System;
using Sage.Diagnostics;

namespace Sage.Business.CRE
{
	/// <summary>
	/// section made of lines
	/// </summary>
	public class SectionWithLines : ISection, ISectionWithLines
	{
		/// <summary>
		/// Every line lives in this single column, so all line and title calls look it up by this
		/// id and changing it here changes them all consistently.
		/// </summary>
		private const string COLUMN_NAME = "line";
		/// <summary>
		/// The lines section is a thin wrapper; rows, columns and headings are all held by this
		/// inner columns section, which this class owns.
		/// </summary>
		private SectionWithColumns section = null;
		
		/// <summary>
		/// class constructor
		/// </summary>
		public SectionWithLines()
		{
			section = new SectionWithColumns();
			// One column at 100 percent gives each line the full page width and satisfies the rule
			// that at least one column must be 100 percent.
			section.AddColumn(COLUMN_NAME, 100, null);
		}

		/// <summary>
		/// class constructor
		/// </summary>
		[CLSCompliant(false)]
		public SectionWithLines(IFormattingService formattingService)
		{
			section = new SectionWithColumns(formattingService);
			// Same single full width column as the default constructor, so formatting service
			// choice does not change the layout.
			section.AddColumn(COLUMN_NAME, 100, null);
		}

		#region ISection members

		#region IColumnCollection Columns
		/// <summary>
		/// columns of this section
		/// </summary>
		public IColumnCollection Columns
		{
			get
			{
				// Callers see the one internal "line" column here, so adding columns through this
				// collection is not possible from this class.
				return section.Columns;
			}
		}
		#endregion

		#region int GetRowCount()
		/// <summary>
		/// gets the number of rows in this section
		/// </summary>
		/// <returns>number of rows in this section</returns>
		public int GetRowCount()
		{
			// Rows are the lines added or inserted so far, including blank lines and not counting
			// titles set by SetTitle.
			return section.GetRowCount();
		}
		#endregion

		#endregion

		#region ISectionWithLines members

		#region void AddLine(string line)
		/// <summary>
		/// add a line to the end of the section
		/// </summary>
		/// <param name="line">line to add</param>
		public void AddLine(string line)
		{
			section.Columns[COLUMN_NAME].AddText(line);
		}
		
		/// <summary>
		/// add a line to the end of the section
		/// </summary>
		/// <param name="line">line to add</param>
		/// <param name="format">format to apply to the added line</param>
		public void AddLine(string line, JournalStringFormat format)
		{
			section.Columns[COLUMN_NAME].AddText(line, format);
		}

		/// <summary>
		/// add a blank line at the end of the section
		/// </summary>
		public void AddBlankLine()
		{
			// A single space is written rather than an empty string so the row still holds text
			// and prints as a blank line.
			AddLine(" ");
		}
		#endregion

		#region void InsertLine(int index, string line)
		/// <summary>
		/// insert a line at the specified position
		/// </summary>
		/// <param name="index">index where to insert the line</param>
		/// <param name="line">line to insert</param>
		public void InsertLine(int index, string line)
		{
			// Negative indexes are rejected here, before the column is touched; the upper bound is
			// left to the column's InsertText.
			ArgumentValidator.ValidateMinIntegerValue(index, "index", this.GetType().Name, 0);
			section.Columns[COLUMN_NAME].InsertText(index, line);
		}
		
		/// <summary>
		/// insert a line at the specified position
		/// </summary>
		/// <param name="index">index where to insert the line</param>
		/// <param name="line">line to insert</param>
		/// <param name="format">format to apply to the inserted line</param>
		public void InsertLine(int index, string line, JournalStringFormat format)
		{
			ArgumentValidator.ValidateMinIntegerValue(index, "index", this.GetType().Name, 0);
			section.Columns[COLUMN_NAME].InsertText(index, line, format);
		}

		/// <summary>
		/// insert a blank line at the specified position
		/// </summary>
		/// <param name="index">index where to insert the blank line</param>
		public void InsertBlankLine(int index)
		{
			// Goes through InsertLine so the blank line gets the same index validation as any
			// other inserted line.
			InsertLine(index, " ");
		}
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
		public void SetTitle(string title, bool setContinueTitle)
		{
			// With setContinueTitle true the same title repeats on later pages; false keeps it on
			// the current page only.
			section.Columns[COLUMN_NAME].SetHeading(title, setContinueTitle);
		}

		/// <summary>
		/// adds a title to the top of the section
		/// </summary>
		/// <param name="title">title line</param>
		/// <param name="setContinueTitle">
		/// if true title is added to subsequent pages and this same title is used for continuation
		/// if false title is added to the current page only
		/// </param>
		/// <param name="format">format to apply to the title</param>
		public void SetTitle(string title, bool setContinueTitle, JournalStringFormat format)
		{
			section.Columns[COLUMN_NAME].SetHeading(title, setContinueTitle, format);
		}
		#endregion

		#region void SetContinueTitle(string title)
		/// <summary>
		/// add continuation line to the top of the section
		/// </summary>
		/// <param name="title">title line to continue</param>
		public void SetContinueTitle(string title)
		{
			// Only sets the heading used on continuation pages, leaving the first page title as it
			// is.
			section.Columns[COLUMN_NAME].SetContinueHeading(title);
		}
		
		/// <summary>
		/// add continuation line to the top of the section
		/// </summary>
		/// <param name="title">title line to continue</param>
		/// <param name="format">format to apply to the title</param>
		public void SetContinueTitle(string title, JournalStringFormat format)
		{
			section.Columns[COLUMN_NAME].SetContinueHeading(title, format);
		}

		#endregion

		#endregion
	}
}
