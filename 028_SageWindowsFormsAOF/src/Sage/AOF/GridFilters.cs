using System.Windows.Forms;

namespace Sage.AOF
{
	/// <summary>
	/// Describes which part of a grid is selected; IGridFacilities uses it to decide which menu
	/// items apply.
	/// </summary>
	public enum GridSelectionState
	{	
		/// <summary>
		/// No selection is made in the area of interest.
		/// </summary>
		Nothing,
		/// <summary>
		/// A single cell is selected.
		/// </summary>
		SingleCell,
		/// <summary>
		/// A range including multiple rows is selected.
		/// </summary>
		MultipleRows,
		/// <summary>
		/// A range including a single row is selected.
		/// </summary>
		OneRow,
		/// <summary>
		/// One or more tables are selected.
		/// </summary>
		GridSection,
		/// <summary>
		/// A range including multiple columns is selected.
		/// </summary>
		MultipleColumns,
		/// <summary>
		/// A range including a single column is selected.
		/// </summary>
		OneColumn,
		/// <summary>
		/// Only cells in a single column are selected.
		/// </summary>
		CellsInColumn,
		/// <summary>
		/// One or more cells are selected and in an edit state.
		/// </summary>
		Editing,
		/// <summary>
		/// All cells are selected and none are in edit mode.
		/// </summary>
		EntireTable,
		/// <summary>
		/// There is no area of interest defined.
		/// </summary>
		All,
	}
	
	public interface IGridFacilities
	{
		GridSelectionState GetSelectionState();
		void AddToMenu(GridSelectionState state, MenuItem item, bool addSeparator);
		/// <summary>
		/// text identifies the menu item whose enabled state is set for the given selection state.
		/// </summary>
		void SetEnabledState(string text, bool state, GridSelectionState type);
		ContextMenu StateMenu(GridSelectionState state);
	}
}
