using System.Drawing;
using System.Windows.Forms;
using Syncfusion.Windows.Forms.Grid;

namespace Sage.Windows.Forms.Shared
{
	/// <summary>
	/// The cell model of grid cells edited with a ComboBoxExt1: its renderer hosts the combo, lists
	/// the data provider's rows in it, and asks the control initializer named here to set it up from
	/// the provider's metadata table. The cell shows its value as static text with a combo button.
	/// </summary>
	public class ComboBoxExt1GridCellModel : GridStaticCellModel
	{
		private IComboDropGridDataProvider _provider;
		private Sage.AOF.WorkingSet _workingSet;
		private string _controlInitializerName;

		public ComboBoxExt1GridCellModel(GridModel grid, IComboDropGridDataProvider provider, Sage.AOF.WorkingSet ws, string controlInitializerName)
			: base(grid)
		{
			_provider = provider;
			_workingSet = ws;
			_controlInitializerName = controlInitializerName;
			ButtonBarSize = new Size(SystemInformation.VerticalScrollBarWidth, 0);
		}

		/// <summary>
		/// The instance name of the control initialization agent that sets the combo up.
		/// </summary>
		public string ControlInitializerName
		{
			get { return _controlInitializerName; }
		}

		public IComboDropGridDataProvider GetProvider()
		{
			return _provider;
		}

		public override GridCellRendererBase CreateRenderer(GridControlBase grid)
		{
			return new ComboBoxExt1GridCellRenderer(grid, this, _workingSet);
		}
	}
}
