using System.Collections.Specialized;

using Sage.AOF;

namespace Sage.Windows.Forms.AOF
{
	public partial class GridSpellCheckerAgent
	{
		/// <summary>
		/// Both the background check and the F7 dialog are on, for the text cells of every column
		/// (CheckOnlyTheseColumns, the control columns left out); the settings coordinator, when
		/// there is one, keeps the choices.
		/// </summary>
		public GridSpellCheckerAgent()
		{
			_gridName = "Grid";
			_controlColumnsName = "ControlColumns";
			_settingsCoordinatorName = "SettingsCoordinator";
			_checkOnlyTheseColumns = new StringCollection();
			_checkOnlyTheseCellTypes = new StringCollection();
			_checkOnlyTheseColumnsSession = new StringCollection();
			_controlColumns = new StringCollection();
			_gridUtility = new GridUtility();
			_spellCheckerCache = new SpellCheckerCache();
			_spellCheckState = new CommandState();
			_foregroundCheckEnabled = true;
			_backgroundCheckEnabled = true;
		}
	}
}
