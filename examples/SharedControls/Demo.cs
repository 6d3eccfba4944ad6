/*
 * Scripts one pass through the shared controls form, using real X pointer and key events. Run
 * queues named steps, each of which turns a control, combo button or grid cell into a screen point
 * and acts on it through X11. A 20 ms timer counts ticks and runs one step every 75 ticks,
 * activating the form on the first such tick. Several steps rely on the step before them: rows are
 * clicked in lists that an earlier button click opened, and the dialog step relies on the Delete
 * click having shown the dialog.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Sage.Windows.Forms.AOF.Tests;
using Sage.Windows.Forms.Shared;
using Syncfusion.Windows.Forms.Grid;

namespace SharedControlsExample
{
	/// <summary>
	/// --demo: uses each control once, as a user would, with the pointer and keys of the X display
	/// (the tests' X11 helper), one step every 1.5 seconds, then closes the form. The help
	/// viewer is echo (it prints the page it is given) unless MONO_HELP_VIEWER names one.
	/// </summary>
	internal static class Demo
	{
		public static void Run(SharedControlsForm form)
		{
			// Set only when unset, so a viewer named in the environment is kept.
			if (Environment.GetEnvironmentVariable("MONO_HELP_VIEWER") == null)
				Environment.SetEnvironmentVariable("MONO_HELP_VIEWER", "echo");
			Queue<KeyValuePair<string, Action>> steps = new Queue<KeyValuePair<string, Action>>();
			// Shorthand that enqueues a named step; steps run in the order these calls are made.
			Action<string, Action> step = delegate(string name, Action action) { steps.Enqueue(new KeyValuePair<string, Action>(name, action)); };
			step("Job's button clicked", () => X11.Click(Button(form.job)));
			step("the list's Job heading clicked", () => X11.Click(Cell(List(form.job), 0, 1)));
			step("its first row clicked", () => X11.Click(Cell(List(form.job), 1, 1)));
			step("Security ID's button clicked", () => X11.Click(Button(form.securityId)));
			step("its third row clicked", () => X11.Click(Cell(List(form.securityId), 3, 1)));
			step("\"Elec\" typed in Trade", () => { form.trade.Focus(); X11.Type(form, "Elec"); });
			step("Down pressed twice in Month", () => { form.month.Focus(); X11.Press(form, Keys.Down); X11.Press(form, Keys.Down); });
			step("the pointer rests on the tip's icon", () => X11.MovePointer(Center(form.tip)));
			step("the tip's icon clicked", delegate
			{
				// The tip control's private _tipWindow field is read by reflection so that the
				// tip's visibility and text can be printed before the click.
				Interop.HoverTool.ToolTipClass tip = (Interop.HoverTool.ToolTipClass)typeof(DataEntryTipControl).GetField("_tipWindow", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(form.tip);
				Console.WriteLine("the tip {0}: {1}", tip.IsVisible() == 1 ? "shows" : "is hidden", tip.Tip);
				X11.Click(Center(form.tip));
			});
			step("cost code 2's button clicked", delegate
			{
				// Cell's indexing passes column - 1 and row - 1, so (0, 1) is the cell of row 2,
				// column 1, that is cost code 2; the point 8 pixels in from its right edge targets
				// the drop-down button.
				Rectangle cell = form.costCodes.GetCellDisplayRectangle(0, 1, false);
				X11.Click(form.costCodes.PointToScreen(new Point(cell.Right - 8, cell.Y + cell.Height / 2)));
			});
			// The current cell's renderer control is the combo opened in the step before, so its
			// list is the one clicked.
			step("the row of 3-310 clicked", () => X11.Click(Cell(List((ComboBoxExt1)form.costCodes.CurrentCell.Renderer.Control), 3, 1)));
			step("the hours of row 3 clicked", () => X11.Click(Cell(form.costCodes, 3, 2)));
			step("More cost codes' button clicked", () => X11.Click(Center(form.more.Controls.Find("btnExpandCollapse", true)[0])));
			step("Load jobs clicked", () => X11.Click(Center(form.load)));
			step("Check files clicked", () => X11.Click(Center(form.check)));
			step("Delete job clicked", () => X11.Click(Center(form.delete)));
			step("Don't ask me again ticked, Yes clicked", delegate
			{
				foreach (Form open in Application.OpenForms)
					if (open is MessageWithCheckBoxOption)
					{
						X11.Click(Center(open.Controls.Find("chkOption", true)[0]));
						X11.Click(Center(open.Controls.Find("btnYes", true)[0]));
					}
			});
			step("Save job clicked", () => X11.Click(Center(form.save)));
			step("Close clicked", () => X11.Click(Center(form.close)));
			// The timer ticks often so that the message loop takes in the X events as they come.
			Timer timer = new Timer();
			timer.Interval = 20;
			int ticks = 0;
			timer.Tick += delegate
			{
				// 75 ticks of 20 ms give the 1.5 seconds between steps.
				if (++ticks % 75 != 0)
					return;
				// The first step runs in the same tick as the activation, at tick 75.
				if (ticks == 75)
					X11.Activate(form);
				if (steps.Count == 0)
				{
					// Stopping here does not close the form; the last step's click on Close does
					// that.
					timer.Stop();
					return;
				}
				KeyValuePair<string, Action> next = steps.Dequeue();
				Console.WriteLine("> " + next.Key);
				next.Value();
			};
			form.Shown += delegate { timer.Start(); };
		}

		private static GridControl List(ComboBoxExt1 combo)
		{
			return ((GridListControl)combo.ListControl).Grid;
		}

		/// <summary>
		/// 8 pixels in from the combo's right edge at mid height, where its drop-down button sits.
		/// </summary>
		private static Point Button(ComboBoxExt1 combo)
		{
			return combo.PointToScreen(new Point(combo.Width - 8, combo.Height / 2));
		}

		private static Point Center(Control control)
		{
			return control.PointToScreen(new Point(control.Width / 2, control.Height / 2));
		}

		// A point near the left of a grid cell (row 0 is the headings) on the screen.
		private static Point Cell(GridControl grid, int row, int col)
		{
			// The grid rectangle is asked for with column - 1 and row - 1, so Cell(list, 3, 1)
			// asks for (0, 2); the point is 8 pixels into the cell from its left at mid height.
			Rectangle cell = grid.GetCellDisplayRectangle(col - 1, row - 1, false);
			return grid.PointToScreen(new Point(cell.X + 8, cell.Y + cell.Height / 2));
		}
	}
}
