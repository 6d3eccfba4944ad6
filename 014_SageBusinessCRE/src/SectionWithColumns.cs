/*
 * Keeps a journal section as an ordered list of columns, each with a share of the page width, a
 * heading, a continuation heading and a list of row texts. AddColumn checks the share and rejects
 * a duplicate id before the column joins the collection. Each column passes its headings and texts
 * through the optional formatting service as they are stored. GetRowCount takes the longest text
 * list, so a shorter column has no text in the last rows.
 */
using System;
using System.Collections;
using Sage.Diagnostics;

namespace Sage.Business.CRE
{
	/// <summary>
	/// Section of a journal made of columns, each a share (percent) of the page width, with a
	/// heading, a continuation heading and rows of text. With a formatting service, description
	/// tokens in the text ([9.4P], ...) are replaced as the text is added.
	/// </summary>
	public class SectionWithColumns : ISection, ISectionWithColumns
	{
		private readonly ColumnCollection _columns = new ColumnCollection();
		private readonly IFormattingService _formattingService;

		public SectionWithColumns()
		{
		}

		[CLSCompliant(false)]
		public SectionWithColumns(IFormattingService formattingService)
		{
			_formattingService = formattingService;
		}

		public IColumnCollection Columns
		{
			get { return _columns; }
		}

		public void AddColumn(string id, float percentage)
		{
			AddColumn(id, percentage, null);
		}

		public void AddColumn(string id, float percentage, JournalStringFormat format)
		{
			// The allowed range is above 0 up to 100; for example, 25 gives a column a quarter of
			// the page width.
			if (percentage <= 0 || percentage > 100)
			{
				throw new ArgumentOutOfRangeException("percentage", percentage, "A column takes more than 0 and at most 100 percent of the page.");
			}
			// A null id is stored as an empty string, so a section can hold only one column whose
			// id is null or empty.
			_columns.Add(new Column(id != null ? id : string.Empty, percentage, format, _formattingService));
		}

		/// <summary>
		/// The number of rows: the most text any column holds.
		/// </summary>
		public int GetRowCount()
		{
			int rows = 0;
			for (int i = 0; i < _columns.Count; i++)
			{
				rows = Math.Max(rows, ((Column)_columns[i]).Texts.Count);
			}
			return rows;
		}

		/// <summary>
		/// A column's heading, continuation heading and rows.
		/// </summary>
		internal sealed class Column : IColumn
		{
			internal readonly string Id;
			internal readonly float Percentage;
			internal readonly ArrayList Texts = new ArrayList();
			internal string Heading;
			internal string ContinueHeading;
			private readonly IFormattingService _formattingService;

			internal Column(string id, float percentage, JournalStringFormat format, IFormattingService formattingService)
			{
				Id = id;
				Percentage = percentage;
				_formattingService = formattingService;
			}

			private string Text(string text)
			{
				// Descriptions are replaced once, when the text is stored, so later reads return
				// the replaced text; null stays null.
				return _formattingService != null && text != null ? _formattingService.ReplaceDescriptions(text) : text;
			}

			public void SetHeading(string heading, bool setContinueHeading)
			{
				SetHeading(heading, setContinueHeading, null);
			}

			public void SetHeading(string heading, bool setContinueHeading, JournalStringFormat format)
			{
				Heading = Text(heading);
				if (setContinueHeading)
				{
					// This copies the already replaced heading, so both headings match until
					// SetContinueHeading replaces the continuation heading.
					ContinueHeading = Heading;
				}
			}

			public void SetContinueHeading(string heading)
			{
				SetContinueHeading(heading, null);
			}

			public void SetContinueHeading(string heading, JournalStringFormat format)
			{
				ContinueHeading = Text(heading);
			}

			public void AddText(string text)
			{
				AddText(text, null);
			}

			public void AddText(string text, JournalStringFormat format)
			{
				Texts.Add(Text(text));
			}

			public void InsertText(int index, string text)
			{
				InsertText(index, text, null);
			}

			public void InsertText(int index, string text, JournalStringFormat format)
			{
				// Inserting shifts the later rows of this column only, so its rows move out of
				// line with the other columns; the index must lie between 0 and Texts.Count.
				Texts.Insert(index, Text(text));
			}
		}

		private sealed class ColumnCollection : IColumnCollection
		{
			private readonly ArrayList _columns = new ArrayList();

			internal void Add(Column column)
			{
				// Ids are compared with string equality, which is case-sensitive.
				if (Find(column.Id) != null)
				{
					throw new ArgumentException(string.Format("The section already has a column {0}.", column.Id), "id");
				}
				_columns.Add(column);
			}

			private Column Find(string id)
			{
				foreach (Column column in _columns)
				{
					if (column.Id == id)
					{
						return column;
					}
				}
				return null;
			}

			public int Count
			{
				get { return _columns.Count; }
			}

			public IColumn this[string id]
			{
				// An unknown id returns null instead of throwing.
				get { return Find(id); }
			}

			public IColumn this[int index]
			{
				get { return (IColumn)_columns[index]; }
			}
		}
	}
}
