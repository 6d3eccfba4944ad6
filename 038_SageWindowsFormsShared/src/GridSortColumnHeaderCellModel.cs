using System.ComponentModel;
using System.Drawing;
using Syncfusion.Windows.Forms.Grid;

namespace Sage.Windows.Forms.Shared
{
	/// <summary>
	/// The header cell of the column a grid list is sorted by: a header with an arrow at its
	/// right, pointing up for ascending and down for descending (the ListSortDirection in the
	/// style's Tag).
	/// </summary>
	public class GridSortColumnHeaderCellModel : GridHeaderCellModel
	{
		public GridSortColumnHeaderCellModel(GridModel grid) : base(grid)
		{
		}

		public override GridCellRendererBase CreateRenderer(GridControlBase control)
		{
			return new GridSortColumnHeaderCellRenderer(control, this);
		}
	}

	public class GridSortColumnHeaderCellRenderer : GridStaticCellRenderer
	{
		// The width the arrow takes at the right of the header (ComboDropGridAgent leaves room for it).
		private const int ArrowAreaWidth = 12;

		public GridSortColumnHeaderCellRenderer(GridControlBase grid, GridCellModelBase cellModel) : base(grid, cellModel)
		{
		}

		protected override void OnDraw(Graphics g, Rectangle clientRectangle, int rowIndex, int colIndex, GridStyleInfo style)
		{
			base.OnDraw(g, clientRectangle, rowIndex, colIndex, style);
			if (g == null || !(style.Tag is ListSortDirection) || clientRectangle.Width < ArrowAreaWidth)
				return;
			int middle = clientRectangle.Right - ArrowAreaWidth / 2 - 1;
			int top = clientRectangle.Top + (clientRectangle.Height - 4) / 2;
			Point[] arrow = (ListSortDirection)style.Tag == ListSortDirection.Ascending
				? new Point[] { new Point(middle - 4, top + 4), new Point(middle + 4, top + 4), new Point(middle, top) }
				: new Point[] { new Point(middle - 4, top), new Point(middle + 4, top), new Point(middle, top + 4) };
			g.FillPolygon(SystemBrushes.ControlDarkDark, arrow);
		}
	}
}
