using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Text;
using Sage.Diagnostics;

namespace Sage.Business.CRE
{
	/// <summary>
	/// A journal document of text sections (SectionWithColumns, SectionWithLines): headers on top
	/// of each page, the body sections, footers at the bottom of each page, laid out in
	/// PageWidthInCharacters columns (80 by default). Column text wraps at word breaks within its
	/// column; a body section that runs onto a new page repeats its continuation headings there.
	/// A file has one page.
	/// </summary>
	public class JournalService : IJournalService
	{
		private readonly ArrayList _headers = new ArrayList();
		private readonly ArrayList _footers = new ArrayList();
		private readonly ArrayList _sections = new ArrayList();
		private int _width = 80;

		public int PageWidthInCharacters
		{
			set
			{
				ArgumentValidator.ValidateMinIntegerValue(value, "PageWidthInCharacters", GetType().Name, 1);
				_width = value;
			}
		}

		public void AddHeader(ISection section)
		{
			ArgumentValidator.ValidateNonNullReference(section, "section", GetType().Name);
			_headers.Add(section);
		}

		public void AddFooter(ISection section)
		{
			ArgumentValidator.ValidateNonNullReference(section, "section", GetType().Name);
			_footers.Add(section);
		}

		public void AddSection(ISection section)
		{
			ArgumentValidator.ValidateNonNullReference(section, "section", GetType().Name);
			_sections.Add(section);
		}

		/// <summary>
		/// Writes the journal as text. When the file can't be written (held open by another
		/// program) and renameWhenInUse is set, the old file is renamed to "name (n).ext" first.
		/// </summary>
		public string SaveToFile(string path, bool renameWhenInUse)
		{
			ArgumentValidator.ValidateNonEmptyString(path, "path", GetType().Name);
			ArrayList lines = Lines(_headers, false);
			foreach (ISection section in _sections)
			{
				lines.AddRange(Lines(section, false));
			}
			lines.AddRange(Lines(_footers, false));
			string text = string.Join(Environment.NewLine, (string[])lines.ToArray(typeof(string))) + Environment.NewLine;
			try
			{
				File.WriteAllText(path, text);
			}
			catch (IOException)
			{
				if (!renameWhenInUse || !File.Exists(path))
				{
					throw;
				}
				string old;
				for (int n = 1; File.Exists(old = Path.Combine(Path.GetDirectoryName(Path.GetFullPath(path)),
					string.Format("{0} ({1}){2}", Path.GetFileNameWithoutExtension(path), n, Path.GetExtension(path)))); n++) {}
				File.Move(path, old);
				File.WriteAllText(path, text);
			}
			return path;
		}

		/// <summary>
		/// Prints the journal in a fixed-pitch font on the settings' printer.
		/// </summary>
		public void Print(PrinterSettings settings)
		{
			ArgumentValidator.ValidateNonNullReference(settings, "settings", GetType().Name);
			ArrayList headers = Lines(_headers, false);
			ArrayList footers = Lines(_footers, false);
			int section = 0;
			int line = 0;
			bool continued = false;
			using (Font font = new Font(FontFamily.GenericMonospace, 10))
			using (PrintDocument document = new PrintDocument())
			{
				document.PrinterSettings = settings;
				document.PrintPage += delegate(object sender, PrintPageEventArgs e)
				{
					float height = font.GetHeight(e.Graphics);
					int room = Math.Max(1, (int)(e.MarginBounds.Height / height) - headers.Count - footers.Count);
					ArrayList page = new ArrayList(headers);
					while (section < _sections.Count && room > 0)
					{
						ArrayList body = Lines((ISection)_sections[section], false);
						if (continued)
						{
							ArrayList heading = Headings((ISection)_sections[section], true);
							int shown = Math.Min(heading.Count, room);
							page.AddRange(heading.GetRange(0, shown));
							room -= shown;
						}
						int take = Math.Max(0, Math.Min(body.Count - line, room));
						page.AddRange(body.GetRange(line, take));
						room -= take;
						line += take;
						continued = line < body.Count;
						if (!continued)
						{
							section++;
							line = 0;
						}
					}
					page.AddRange(footers);
					float y = e.MarginBounds.Top;
					foreach (string text in page)
					{
						e.Graphics.DrawString(text, font, Brushes.Black, e.MarginBounds.Left, y);
						y += height;
					}
					e.HasMorePages = section < _sections.Count;
				};
				document.Print();
			}
		}

		private ArrayList Lines(ArrayList sections, bool continued)
		{
			ArrayList lines = new ArrayList();
			foreach (ISection section in sections)
			{
				lines.AddRange(Lines(section, continued));
			}
			return lines;
		}

		/// <summary>
		/// The section's headings (the continuation headings when continued), then its rows.
		/// </summary>
		private ArrayList Lines(ISection section, bool continued)
		{
			ArrayList lines = Headings(section, continued);
			for (int row = 0; row < section.GetRowCount(); row++)
			{
				string[] cells = new string[section.Columns.Count];
				for (int i = 0; i < cells.Length; i++)
				{
					ArrayList texts = Column(section, i).Texts;
					cells[i] = row < texts.Count ? (string)texts[row] : null;
				}
				lines.AddRange(Layout(section, cells));
			}
			return lines;
		}

		private ArrayList Headings(ISection section, bool continued)
		{
			string[] cells = new string[section.Columns.Count];
			bool any = false;
			for (int i = 0; i < cells.Length; i++)
			{
				cells[i] = continued ? Column(section, i).ContinueHeading : Column(section, i).Heading;
				any |= cells[i] != null;
			}
			return any ? Layout(section, cells) : new ArrayList();
		}

		private static SectionWithColumns.Column Column(ISection section, int index)
		{
			return (SectionWithColumns.Column)section.Columns[index];
		}

		/// <summary>
		/// One row of cells side by side, each wrapped within its column's share of the width.
		/// </summary>
		private ArrayList Layout(ISection section, string[] cells)
		{
			ArrayList[] wrapped = new ArrayList[cells.Length];
			int[] widths = new int[cells.Length];
			int height = 1;
			for (int i = 0; i < cells.Length; i++)
			{
				widths[i] = Math.Max(1, (int)(Column(section, i).Percentage * _width / 100));
				wrapped[i] = Wrap(cells[i] != null ? cells[i] : string.Empty, widths[i]);
				height = Math.Max(height, wrapped[i].Count);
			}
			ArrayList lines = new ArrayList();
			for (int l = 0; l < height; l++)
			{
				StringBuilder line = new StringBuilder();
				for (int i = 0; i < cells.Length; i++)
				{
					line.Append((l < wrapped[i].Count ? (string)wrapped[i][l] : string.Empty).PadRight(widths[i]));
				}
				lines.Add(line.ToString().TrimEnd());
			}
			return lines;
		}

		private static ArrayList Wrap(string text, int width)
		{
			ArrayList lines = new ArrayList();
			foreach (string paragraph in text.Replace("\r\n", "\n").Split('\n'))
			{
				string rest = paragraph;
				while (rest.Length > width)
				{
					int cut = rest.LastIndexOf(' ', width);
					if (cut <= 0)
					{
						cut = width;
					}
					lines.Add(rest.Substring(0, cut).TrimEnd());
					rest = rest.Substring(cut).TrimStart();
				}
				lines.Add(rest);
			}
			return lines;
		}
	}
}
