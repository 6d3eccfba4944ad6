/*
 * Holds an enable mode and a show flag for one grid clipboard operation, and vetoes a cut, copy or
 * paste event when the mode forbids it. The derived classes shown call this check first and then
 * add their own. A veto sets Handled and a false Result.
 */
using System.Windows.Forms;

using Syncfusion.ComponentModel;
using Syncfusion.Windows.Forms.Grid;

using Sage.AOF;

namespace Sage.Windows.Forms.AOF
{
	/// <summary>
	///	Summary description for GridClipboardOptions.
	/// </summary>
	public abstract class GridClipboardOptions
	{
		#region Members

		private ClipboardEnabledOptions _enabled = ClipboardEnabledOptions.Enabled;

		private bool _show = true;

		#endregion

		#region Public Properties

		public ClipboardEnabledOptions EnabledOption
		{
			get
			{
				return _enabled;
			}
			set
			{
				_enabled = value;
			}
		}

		public bool Show
		{
			get
			{
				return _show;
			}
			set
			{
				_show = value;
			}
		}

		#endregion

		#region Public Methods

		internal virtual void EnableClipboardOperation(GridDataBoundGrid grid, GridSelectionState state, GridCutPasteEventArgs e)
		{
			// An event already handled by an earlier check keeps its result.
			if (e.Handled == true)
				return;

			if (EnabledOption == ClipboardEnabledOptions.Disabled)
			{
				e.Handled = true;
				e.Result = false;
			}
			else if (EnabledOption == ClipboardEnabledOptions.CurrentCellOnly)
			{
				// CurrentCellOnly allows the operation only while editing or with a single cell
				// selected. Any other selection state is vetoed.
				if (state != GridSelectionState.Editing &&
					state != GridSelectionState.SingleCell)
				{
					e.Handled = true;
					e.Result = false;
				}
			}
		}
		#endregion
	}
}
