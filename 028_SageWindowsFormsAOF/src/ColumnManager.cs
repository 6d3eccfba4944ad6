using System;
using System.Collections;
using Syncfusion.Windows.Forms.Grid;

namespace Sage.Windows.Forms.AOF
{
	/// <summary>
	/// Orders a grid's bound columns as a saved GridState had them, and gives each column's saved
	/// state. A column the state does not know keeps its place after the known ones and gets the
	/// place it ends up in, with its width reset and shown.
	/// </summary>
	public class ColumnManager : IComparer
	{
		private Hashtable _states = new Hashtable();
		private ArrayList _unknown = new ArrayList();

		public ColumnManager(ArrayList columnStates)
		{
			foreach (ColState state in columnStates)
			{
				_states[state.DataName] = state;
			}
		}

		/// <summary>
		/// The saved state of the column with this mapping name.
		/// </summary>
		public ColState GetState(string mappingName)
		{
			ColState state = (ColState)_states[mappingName];
			if (state == null)
			{
				if (!_unknown.Contains(mappingName))
				{
					_unknown.Add(mappingName);
				}
				state = new ColState();
				state.DataName = mappingName;
				state.Location = _states.Count + _unknown.IndexOf(mappingName) + 1;
			}
			return state;
		}

		public int Compare(object x, object y)
		{
			return Location((GridBoundColumn)x).CompareTo(Location((GridBoundColumn)y));
		}

		private int Location(GridBoundColumn column)
		{
			ColState state = (ColState)_states[column.MappingName];
			return state == null ? int.MaxValue : state.Location;
		}
	}
}
