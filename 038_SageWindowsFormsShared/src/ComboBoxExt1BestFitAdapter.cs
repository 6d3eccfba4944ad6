/*
 * Adapts ComboBoxExt1 controls to IBestFitAdapter. AddComboBox hooks a combo's KeyPress, which
 * raises BestFit with the combo as sender, and the agent passes that sender back as o to the row
 * methods. Those methods work on the combo's grid list. Row indexes here count data rows from 0,
 * while the grid keeps its header in row 0.
 */
using System.Collections;
using System.Windows.Forms;
using Sage.Windows.Forms.AOF;
using Syncfusion.Windows.Forms.Grid;

namespace Sage.Windows.Forms.Shared
{
	/// <summary>
	/// Lets the best-fit agent move a ComboBoxExt1's grid list to the first row starting with the
	/// keys typed into the combo: each key pressed raises BestFit with the combo as sender.
	/// </summary>
	public class ComboBoxExt1BestFitAdapter : IBestFitAdapter
	{
		private ArrayList _comboBoxes = new ArrayList();

		public event BestFitHandler BestFit;

		public void AddComboBox(ComboBoxExt1 combo)
		{
			// Hooking a combo twice would raise BestFit twice per key.
			if (_comboBoxes.Contains(combo))
				return;
			_comboBoxes.Add(combo);
			combo.KeyPress += new KeyPressEventHandler(Combo_KeyPress);
		}

		private void Combo_KeyPress(object sender, KeyPressEventArgs e)
		{
			if (BestFit != null)
				BestFit(sender, new BestFitEventArgs(e));
		}

		private static GridListControl GridList(object o)
		{
			return ((ComboBoxExt1)o).ListControl as GridListControl;
		}

		public int GetCurrentRowIndex(object o)
		{
			return GridList(o).SelectedIndex;
		}

		public void SetCurrentRowIndex(object o, int index)
		{
			GridList(o).SelectedIndex = index;
			((ComboBoxExt1)o).UpdateText(true);
		}

		public int GetRowCount(object o)
		{
			return GridList(o).Grid.RowCount;
		}

		public string GetRowValue(object o, int rowIndex)
		{
			GridListControl gridList = GridList(o);
			// Header texts in row 0 are matched against DisplayMember, so rowIndex 2 reads grid
			// row 3 of that column.
			for (int col = 1; col <= gridList.Grid.ColCount; col++)
			{
				if (gridList.Grid[0, col].Text == gridList.DisplayMember)
					return gridList.Grid[rowIndex + 1, col].Text;
			}
			// Without a matching header the first column is used; a grid with no columns gives
			// null.
			return gridList.Grid.ColCount > 0 ? gridList.Grid[rowIndex + 1, 1].Text : null;
		}

		public string GetSourceTableName(object o)
		{
			return GridList(o).Name;
		}

		public string GetCurrentFieldName(object o)
		{
			return GridList(o).DisplayMember;
		}
	}
}
