// Stand-in for DataDynamics ActiveReports' ActiveReport, the base class of HMDARAW's rpt* reports.
// Run() lays the report out as plain text pages in Document: the title on each page, the fixed
// text lines the report added, then the rows of DataSource (a DataView or a DataTable), either as a
// table (one line per row under column headings) or as records ("caption: value" per field).
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Linq;
using DataDynamics.ActiveReports.Document;

namespace DataDynamics.ActiveReports
{
	/// <summary>How Run lays out the rows of the data source.</summary>
	public enum RowLayout
	{
		/// <summary>One line per row under a heading line of captions.</summary>
		Table,
		/// <summary>One "caption: value" line per field, a blank line between rows.</summary>
		Record
	}

	public class ActiveReport : Component
	{
		private class Field
		{
			public string Name;
			public string Caption;
			public string Format;
		}

		private readonly List<Field> _fields = new List<Field>();
		private readonly List<string> _text = new List<string>();
		private readonly Document.Document _document = new Document.Document("ARNet Document");

		public ActiveReport()
		{
			Title = GetType().Name;
			Layout = RowLayout.Table;
			PageLines = 56;
		}

		/// <summary>Printed at the top of every page; the class name unless the report sets it.</summary>
		public string Title { get; set; }

		/// <summary>A DataView or a DataTable (typed or not) whose rows Run lays out.</summary>
		public object DataSource { get; set; }

		/// <summary>The pages of the last Run; the same object for the life of the report.</summary>
		public Document.Document Document
		{
			get { return _document; }
		}

		protected RowLayout Layout { get; set; }

		/// <summary>Body lines per page (title and page number not counted).</summary>
		protected int PageLines { get; set; }

		/// <summary>Shows column <paramref name="name"/> of the data source under <paramref name="caption"/>,
		/// in the order of the calls. <paramref name="format"/> is a composite format such as "{0:N0}".
		/// With no call, every column is shown under its Caption.</summary>
		protected void AddField(string name, string caption, string format = null)
		{
			_fields.Add(new Field { Name = name, Caption = caption, Format = format });
		}

		/// <summary>Adds fixed lines shown before the rows; a line break in a string starts a new line.</summary>
		protected void AddText(params string[] lines)
		{
			foreach (string text in lines)
				_text.AddRange(text.Replace("\r\n", "\n").Split('\n'));
		}

		/// <summary>The text shown for field <paramref name="name"/> of <paramref name="row"/>; a report
		/// overrides it to turn codes into words or to build a field from several columns.</summary>
		protected virtual string FieldText(DataRow row, string name)
		{
			if (!row.Table.Columns.Contains(name) || row.IsNull(name))
				return "";
			Field field = _fields.Find(f => f.Name == name);
			return field != null && field.Format != null ? string.Format(field.Format, row[name]) : Convert.ToString(row[name]);
		}

		public void Run()
		{
			DataTable table;
			List<DataRow> rows = Rows(out table);
			List<Field> fields = _fields.Count > 0 || table == null ? _fields
				: table.Columns.Cast<DataColumn>().Select(c => new Field { Name = c.ColumnName, Caption = c.Caption }).ToList();

			var pages = new List<Page>();
			Page page = null;
			bool headed = false;
			Action<string[]> newPage = header =>
			{
				page = new Page(Title, pages.Count + 1);
				pages.Add(page);
				headed = header != null;
				if (headed)
					page.Lines.AddRange(header);
			};
			// Keeps a block on one page when it fits on an empty one; a table's heading starts every page.
			Action<string[], string[]> place = (block, header) =>
			{
				int heading = header != null && !headed ? header.Length : 0;
				if (page == null || (page.Lines.Count + heading + block.Length > PageLines
					&& block.Length + (header == null ? 0 : header.Length) <= PageLines))
					newPage(header);
				else if (heading > 0)
				{
					page.Lines.AddRange(header);
					headed = true;
				}
				foreach (string line in block)
				{
					if (page.Lines.Count >= PageLines)
						newPage(header);
					page.Lines.Add(line);
				}
			};

			foreach (string line in _text)
				place(new[] { line }, null);
			if (fields.Count > 0 && table != null)
			{
				List<string[]> cells = rows.Select(r => fields.Select(f => FieldText(r, f.Name)).ToArray()).ToList();
				if (Layout == RowLayout.Table)
				{
					int[] widths = fields.Select((f, i) => cells.Select(c => c[i].Length).Concat(new[] { f.Caption.Length }).Max()).ToArray();
					string[] header = { Join(fields.Select(f => f.Caption), widths), new string('-', widths.Sum() + 2 * (widths.Length - 1)) };
					if (cells.Count == 0)
						place(new string[0], header);
					foreach (string[] c in cells)
						place(new[] { Join(c, widths) }, header);
				}
				else
				{
					int width = fields.Max(f => f.Caption.Length) + 2;
					foreach (string[] c in cells)
						place(fields.Select((f, i) => (f.Caption + ":").PadRight(width) + c[i]).Concat(new[] { "" }).ToArray(), null);
				}
			}
			_document.SetPages(pages);
		}

		/// <summary>Drops the pages of the last run, ready for the next Run.</summary>
		public void Restart()
		{
			_document.SetPages(new List<Page>());
		}

		protected override void Dispose(bool disposing)
		{
			DataSource = null;
			base.Dispose(disposing);
		}

		private List<DataRow> Rows(out DataTable table)
		{
			var view = DataSource as DataView;
			if (view != null)
			{
				table = view.Table;
				return view.Cast<DataRowView>().Select(v => v.Row).ToList();
			}
			table = DataSource as DataTable;
			if (table != null)
				return table.Rows.Cast<DataRow>().Where(r => r.RowState != DataRowState.Deleted).ToList();
			if (DataSource != null)
				throw new NotSupportedException("DataSource must be a DataView or a DataTable.");
			return new List<DataRow>();
		}

		private static string Join(IEnumerable<string> values, int[] widths)
		{
			return string.Join("  ", values.Select((v, i) => v.PadRight(widths[i]))).TrimEnd();
		}
	}
}
