// Stand-in for DataDynamics ActiveReports' Viewer control (Viewer, ReportViewer, Toolbar,
// TableOfContents, ViewType): a UserControl that shows its Document's pages one under another in
// a scrollable panel, under a tool strip.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace DataDynamics.ActiveReports.Viewer
{
	/// <summary>
	/// Viewer is a UserControl holding a ReportViewer panel that fills it and a Toolbar on top;
	/// setting Document moves its PagesChanged handler to the new document, so a later page list
	/// resets the panel. ReportViewer.Reset sizes the scroll area for 816×1056 pages in
	/// MultiplePageCols columns at the current zoom (kept between 0.1 and 4) and repaints, and
	/// OnPaint draws only the pages that meet the clip rectangle. Reset checks Toolbar for null
	/// because the constructor builds ReportViewer first. Scrolling, the wheel and page moves
	/// refresh the toolbar's "n / count" label. Toolbar buttons given no action are disabled; the
	/// others move between pages, zoom, print through Document.Print (errors go to a message box),
	/// copy the current page's text or change the panel's back colour.
	/// </summary>
	public enum ViewType
	{
		Normal
	}

	public class Viewer : UserControl
	{
		private Document.Document _document;

		public Viewer()
		{
			TableOfContents = new TableOfContents();
			ReportViewer = new ReportViewer(this) { Dock = DockStyle.Fill };
			Toolbar = new Toolbar(this) { Dock = DockStyle.Top };
			Controls.Add(ReportViewer);
			Controls.Add(Toolbar);
			Document = new Document.Document("");
		}

		/// <summary>The document shown; a later Run of its report shows at once.</summary>
		public Document.Document Document
		{
			get { return _document; }
			set
			{
				if (_document != null)
					_document.PagesChanged -= DocumentPagesChanged;
				_document = value;
				if (_document != null)
					_document.PagesChanged += DocumentPagesChanged;
				ReportViewer.Reset();
			}
		}

		public ReportViewer ReportViewer { get; private set; }

		public TableOfContents TableOfContents { get; private set; }

		public int TabTitleLength { get; set; }

		public Toolbar Toolbar { get; private set; }

		internal int PageCount
		{
			get { return _document == null ? 0 : _document.Pages.Count; }
		}

		private void DocumentPagesChanged(object sender, EventArgs e)
		{
			ReportViewer.Reset();
		}
	}

	/// <summary>The scrollable area where the pages are drawn, MultiplePageCols pages to a row.</summary>
	public class ReportViewer : Panel
	{
		private const int PageWidth = 816, PageHeight = 1056, PageMargin = 72, Gap = 20;
		private readonly Viewer _viewer;
		private int _cols = 1;
		private float _zoom = 1f;

		internal ReportViewer(Viewer viewer)
		{
			_viewer = viewer;
			AutoScroll = true;
			DoubleBuffered = true;
			ResizeRedraw = true;
			MultiplePageRows = 1;
		}

		public bool AllowSplitter { get; set; }

		public int MultiplePageCols
		{
			get { return _cols; }
			set
			{
				_cols = Math.Max(1, value);
				Reset();
			}
		}

		public int MultiplePageRows { get; set; }

		public bool RulerVisible { get; set; }

		public ViewType ViewType { get; set; }

		/// <summary>Zero-based index of the page in the middle of the view; setting it scrolls that page to the top.</summary>
		public int CurrentPage
		{
			get { return Math.Min((int)((ClientSize.Height / 2 - AutoScrollPosition.Y) / ((PageHeight + Gap) * _zoom)) * _cols, Math.Max(0, _viewer.PageCount - 1)); }
			set
			{
				AutoScrollPosition = new Point(-AutoScrollPosition.X, (int)(Math.Max(0, value) / _cols * (PageHeight + Gap) * _zoom));
				_viewer.Toolbar.ShowPosition();
			}
		}

		internal float Zoom
		{
			get { return _zoom; }
			set
			{
				_zoom = Math.Max(0.1f, Math.Min(4f, value));
				Reset();
			}
		}

		internal float PageWidthZoom()
		{
			return (ClientSize.Width - SystemInformation.VerticalScrollBarWidth) / (float)(Gap + _cols * (PageWidth + Gap));
		}

		internal float WholePageZoom()
		{
			return Math.Min(PageWidthZoom(), ClientSize.Height / (float)(PageHeight + 2 * Gap));
		}

		internal void Reset()
		{
			int rows = (_viewer.PageCount + _cols - 1) / _cols;
			AutoScrollMinSize = new Size((int)((Gap + _cols * (PageWidth + Gap)) * _zoom), (int)((Gap + rows * (PageHeight + Gap)) * _zoom));
			Invalidate();
			if (_viewer.Toolbar != null)
				_viewer.Toolbar.ShowPosition();
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);
			if (_viewer.Document == null)
				return;
			Graphics g = e.Graphics;
			g.TranslateTransform(AutoScrollPosition.X, AutoScrollPosition.Y);
			g.ScaleTransform(_zoom, _zoom);
			var pages = _viewer.Document.Pages;
			for (int i = 0; i < pages.Count; i++)
			{
				var page = new Rectangle(Gap + i % _cols * (PageWidth + Gap), Gap + i / _cols * (PageHeight + Gap), PageWidth, PageHeight);
				var onScreen = new RectangleF(page.X * _zoom + AutoScrollPosition.X, page.Y * _zoom + AutoScrollPosition.Y, (PageWidth + 4) * _zoom, (PageHeight + 4) * _zoom);
				if (!onScreen.IntersectsWith(e.ClipRectangle))
					continue;
				g.FillRectangle(Brushes.DimGray, page.X + 4, page.Y + 4, page.Width, page.Height);
				g.FillRectangle(Brushes.White, page);
				g.DrawRectangle(Pens.Black, page);
				pages[i].Draw(g, new RectangleF(page.X + PageMargin, page.Y + PageMargin, PageWidth - 2 * PageMargin, PageHeight - 2 * PageMargin), pages.Count);
			}
		}

		protected override void OnScroll(ScrollEventArgs se)
		{
			base.OnScroll(se);
			_viewer.Toolbar.ShowPosition();
		}

		protected override void OnMouseWheel(MouseEventArgs e)
		{
			base.OnMouseWheel(e);
			_viewer.Toolbar.ShowPosition();
		}

		protected override void OnMouseEnter(EventArgs e)
		{
			base.OnMouseEnter(e);
			Focus();
		}
	}

	/// <summary>The viewer's tool strip. Tools(i) are its items; the program hides 0-14 and 23 by index.</summary>
	public class Toolbar : ToolStrip
	{
		private readonly Viewer _viewer;
		private readonly ToolStripLabel _position = new ToolStripLabel();
		private readonly ToolStripComboBox _zoom = new ToolStripComboBox { DropDownStyle = ComboBoxStyle.DropDownList, AutoSize = false, Width = 60 };

		internal Toolbar(Viewer viewer)
		{
			_viewer = viewer;
			GripStyle = ToolStripGripStyle.Hidden;
			_zoom.Items.AddRange(new object[] { "50%", "75%", "100%", "150%", "200%" });
			_zoom.SelectedIndexChanged += (s, e) => Report.Zoom = float.Parse(((string)_zoom.SelectedItem).TrimEnd('%')) / 100f;
			Items.AddRange(new ToolStripItem[]
			{
				Button("Return to parent", null),  // 0: the stand-in has no drill-down reports
				Button("Previous parent", null),   // 1
				Button("Parameters", null),        // 2: nor report parameters
				Button("Refresh", () => Report.Invalidate()),
				Button("First", () => Report.CurrentPage = 0),
				Button("Previous", () => Report.CurrentPage = Report.CurrentPage - Report.MultiplePageCols),
				_position,                         // 6
				Button("Next", () => Report.CurrentPage = Report.CurrentPage + Report.MultiplePageCols),
				Button("Last", () => Report.CurrentPage = _viewer.PageCount - 1),
				new ToolStripSeparator(),          // 9
				Button("Export", null),            // 10: nor file formats
				Button("Save", null),              // 11
				new ToolStripSeparator(),          // 12
				_zoom,                             // 13
				new ToolStripSeparator(),          // 14
				Button("Print", Print),            // 15
				Button("Copy", Copy),              // 16
				new ToolStripSeparator(),          // 17
				Button("Zoom out", () => Report.Zoom = Report.Zoom / 1.25f),
				Button("Zoom in", () => Report.Zoom = Report.Zoom * 1.25f),
				new ToolStripSeparator(),          // 20
				Button("Page width", () => Report.Zoom = Report.PageWidthZoom()),
				Button("Whole page", () => Report.Zoom = Report.WholePageZoom()),
				Button("Background", ChooseBackColor) // 23
			});
		}

		public bool DisplayToolTips
		{
			get { return ShowItemToolTips; }
			set { ShowItemToolTips = value; }
		}

		public ToolStripItemCollection Tools
		{
			get { return Items; }
		}

		private ReportViewer Report
		{
			get { return _viewer.ReportViewer; }
		}

		internal void ShowPosition()
		{
			int count = _viewer.PageCount;
			_position.Text = count == 0 ? "0 / 0" : (Report.CurrentPage + 1) + " / " + count;
		}

		private static ToolStripButton Button(string text, Action click)
		{
			var button = new ToolStripButton(text) { DisplayStyle = ToolStripItemDisplayStyle.Text, ToolTipText = text, Enabled = click != null };
			if (click != null)
				button.Click += (s, e) => click();
			return button;
		}

		private void Print()
		{
			try
			{
				_viewer.Document.Print(true, true);
			}
			catch (Exception ex)
			{
				MessageBox.Show(ex.Message, _viewer.Document.Name, MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
		}

		private void Copy()
		{
			if (_viewer.PageCount > 0)
				Clipboard.SetText(_viewer.Document.Pages[Report.CurrentPage].Text());
		}

		private void ChooseBackColor()
		{
			using (var dialog = new ColorDialog { Color = Report.BackColor })
				if (dialog.ShowDialog() == DialogResult.OK)
					Report.BackColor = dialog.Color;
		}
	}

	public class TableOfContents
	{
		public string Text { get; set; }

		public int Width { get; set; }
	}
}
