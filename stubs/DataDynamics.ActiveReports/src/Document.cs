// Stand-in for DataDynamics ActiveReports' Document namespace (Document, Page, Printer): the text
// pages a report run made, which a Viewer shows and Print sends to a System.Drawing printer.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Printing;
using System.Linq;
using System.Windows.Forms;

namespace DataDynamics.ActiveReports.Document
{
	public class Document
	{
		public Document(string name)
		{
			Name = name;
			Pages = new List<Page>();
			Printer = new Printer();
		}

		public string Name { get; set; }

		public List<Page> Pages { get; private set; }

		public Printer Printer { get; private set; }

		internal event EventHandler PagesChanged;

		internal void SetPages(List<Page> pages)
		{
			Pages = pages;
			if (PagesChanged != null)
				PagesChanged(this, EventArgs.Empty);
		}

		/// <summary>Prints the pages on Printer, after the print dialog when asked (Cancel prints
		/// nothing), with the framework's printing status window when asked.</summary>
		public void Print(bool showPrintDialog, bool showPrintProgressDialog)
		{
			using (var document = new PrintDocument())
			{
				document.DocumentName = Name;
				document.PrinterSettings = Printer.PrinterSettings;
				PrinterSettings settings = document.PrinterSettings;
				settings.MinimumPage = 1;
				settings.MaximumPage = Math.Max(1, Pages.Count);
				if (showPrintDialog)
					using (var dialog = new PrintDialog { Document = document, AllowSomePages = true })
						if (dialog.ShowDialog() != DialogResult.OK)
							return;
				var standard = new StandardPrintController();
				document.PrintController = showPrintProgressDialog ? new PrintControllerWithStatusDialog(standard) : (PrintController)standard;
				bool some = settings.PrintRange == PrintRange.SomePages;
				int next = some ? settings.FromPage - 1 : 0;
				int last = some ? Math.Min(settings.ToPage, Pages.Count) : Pages.Count;
				document.PrintPage += (sender, e) =>
				{
					if (next < last)
						Pages[next].Draw(e.Graphics, e.MarginBounds, Pages.Count);
					next++;
					e.HasMorePages = next < last;
				};
				document.Print();
			}
		}
	}

	/// <summary>One page: the report title and the body lines, drawn in a fixed-width font.</summary>
	public class Page
	{
		private static readonly Font TitleFont = new Font(FontFamily.GenericSansSerif, 12f, FontStyle.Bold);
		private static readonly Font BodyFont = new Font(FontFamily.GenericMonospace, 9f);

		public Page(string title, int number)
		{
			Title = title;
			Number = number;
			Lines = new List<string>();
		}

		public string Title { get; private set; }

		public int Number { get; private set; }

		public List<string> Lines { get; private set; }

		/// <summary>Draws the page into <paramref name="area"/> (the space inside the margins),
		/// narrowing the text when its longest line is wider than the area.</summary>
		internal void Draw(Graphics g, RectangleF area, int pageCount)
		{
			GraphicsState state = g.Save();
			g.TranslateTransform(area.X, area.Y);
			string longest = Lines.OrderByDescending(l => l.Length).FirstOrDefault() ?? "";
			float width = g.MeasureString(longest, BodyFont).Width;
			float scale = width > area.Width ? area.Width / width : 1f;
			g.ScaleTransform(scale, scale);
			g.DrawString(Title, TitleFont, Brushes.Black, 0, 0);
			float line = BodyFont.GetHeight(g);
			float y = TitleFont.GetHeight(g) * 2;
			foreach (string text in Lines)
			{
				g.DrawString(text, BodyFont, Brushes.Black, 0, y);
				y += line;
			}
			g.Restore(state);
			string footer = "Page " + Number + " of " + pageCount;
			g.DrawString(footer, BodyFont, Brushes.Black, area.Right - g.MeasureString(footer, BodyFont).Width, area.Bottom - BodyFont.GetHeight(g));
		}

		internal string Text()
		{
			return Title + Environment.NewLine + Environment.NewLine + string.Join(Environment.NewLine, Lines);
		}
	}

	/// <summary>The printer a Document prints on: the system's default one until PrinterName is set.</summary>
	public class Printer
	{
		private PrinterSettings _settings;

		internal PrinterSettings PrinterSettings
		{
			get { return _settings ?? (_settings = new PrinterSettings()); }
		}

		public string PrinterName
		{
			get { return PrinterSettings.PrinterName; }
			set { PrinterSettings.PrinterName = value; }
		}

		/// <summary>Reads the system's printer settings afresh (the default printer may have changed).</summary>
		public void Reinitialize()
		{
			_settings = new PrinterSettings();
		}
	}
}
