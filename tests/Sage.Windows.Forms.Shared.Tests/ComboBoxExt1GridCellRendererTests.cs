using System.Drawing;
using System.Windows.Forms;
using NUnit.Framework;
using Sage.AOF;
using Sage.Windows.Forms.AOF.Tests;
using Syncfusion.Windows.Forms.Grid;
using Syncfusion.Windows.Forms.Tools;

namespace Sage.Windows.Forms.Shared.Tests
{
	/// <summary>
	/// A grid cell of the ComboBoxExt1 cell model is edited in a combo shown over it, listing the
	/// provider's rows: the chosen row's value is saved to the cell when the edit ends; a click on
	/// the cell's button opens the list where a click activates the cell; an exclusive list takes no
	/// text outside the list, and Escape puts the cell's value back.
	/// </summary>
	[TestFixture]
	public class ComboBoxExt1GridCellRendererTests
	{
		private Form _form;
		private GridControl _grid;

		[SetUp]
		public void ShowGrid()
		{
			_form = new Form();
			_grid = new GridControl();
			_grid.Size = new Size(300, 200);
			_form.Controls.Add(_grid);
			_grid.ColCount = 1;
			_grid.RowCount = 2;
			_grid.CellModels.Add("JobCombo", new ComboBoxExt1GridCellModel(_grid.Model, new ComboDropGridAgentTests.JobsProvider(), new WorkingSet(), "Init"));
			_grid.Model.ColStyles[1].CellType = "JobCombo";
			_grid.Model[1, 1].CellValue = "B";
			_grid.Model[2, 1].CellValue = "A";
			_form.Show();
		}

		[TearDown]
		public void CloseGrid()
		{
			_form.Dispose();
		}

		// Moves to row 1 and begins its edit; the combo editing it.
		private ComboBoxExt1 BeginEdit()
		{
			_grid.CurrentCell.MoveTo(1, 1);
			Assert.IsTrue(_grid.CurrentCell.BeginEdit());
			_grid.Refresh();
			foreach (Control control in _grid.Controls)
				if (control is ComboBoxExt1)
					return (ComboBoxExt1)control;
			return null;
		}

		[Test]
		public void ChosenRowIsSavedToTheCellOnEndEdit()
		{
			ComboBoxExt1 combo = BeginEdit();
			Assert.IsTrue(combo.Visible);
			Assert.AreEqual(_grid.GetCellDisplayRectangle(0, 0, false).Location, combo.Location);
			Assert.AreEqual("B", combo.Text);

			combo.SelectedValue = "C";
			combo.UpdateText(true);
			Assert.IsTrue(_grid.CurrentCell.IsModified);
			Assert.AreEqual("B", _grid.Model[1, 1].CellValue);
			Assert.IsTrue(_grid.CurrentCell.EndEdit());
			Assert.AreEqual("C", _grid.Model[1, 1].CellValue);
			Assert.IsFalse(combo.Visible);

			// An empty cell is edited too.
			_grid.Model[2, 1].CellValue = null;
			_grid.CurrentCell.MoveTo(2, 1);
			Assert.IsTrue(_grid.CurrentCell.BeginEdit());
		}

		[Test]
		public void TheCellsButtonOpensTheListOnAnActivatingClickAndAClickedRowBecomesTheValue()
		{
			_grid.CurrentCell.MoveTo(1, 1);
			Rectangle cell = _grid.GetCellDisplayRectangle(0, 0, false);
			Point button = _grid.PointToScreen(new Point(cell.Right - 5, cell.Y + cell.Height / 2));
			X11.Click(button);
			X11.Pump(delegate { return false; }, 1);
			Assert.IsFalse(_grid.CurrentCell.IsEditing, "one click is no activating click by default");

			_grid.Model.Options.ActivateCurrentCellBehavior = GridCellActivateAction.ClickOnCell;
			X11.Click(button);
			ComboBoxExt1 combo = (ComboBoxExt1)_grid.CurrentCell.Renderer.Control;
			Assert.IsTrue(X11.Pump(delegate { return combo.PopupContainer.IsShowing(); }));
			GridControl list = ((GridListControl)combo.ListControl).Grid;
			Rectangle row = list.GetCellDisplayRectangle(0, 0, false);
			X11.Click(list.PointToScreen(new Point(row.X + 5, row.Y + row.Height / 2)));
			X11.Pump(delegate { return !combo.PopupContainer.IsShowing(); });
			Assert.AreEqual("A", combo.Text);
			Assert.IsTrue(_grid.CurrentCell.EndEdit());
			Assert.AreEqual("A", _grid.Model[1, 1].CellValue);
		}

		[Test]
		public void ExclusiveListRefusesOtherTextAndEscapeRestoresTheCell()
		{
			_grid.Model.ColStyles[1].ExclusiveChoiceList = true;
			ComboBoxExt1 combo = BeginEdit();
			GridCellRendererBase renderer = _grid.CurrentCell.Renderer;
			Assert.IsFalse(((ComboBoxExt1GridCellRenderer)renderer).ValidateString("Z"));
			Assert.IsTrue(((ComboBoxExt1GridCellRenderer)renderer).ValidateString("A"));

			combo.SelectedValue = "A";
			combo.UpdateText(true);
			X11.Activate(_form);
			combo.Focus();
			X11.Pump(delegate { return combo.ContainsFocus; });
			bool escapeTyped = false;
			combo.KeyPress += delegate(object sender, KeyPressEventArgs e) { escapeTyped |= e.KeyChar == (char)Keys.Escape; };
			X11.Press(_form, Keys.Escape);
			X11.Pump(delegate { return !_grid.CurrentCell.IsEditing; });
			// Mono turns Escape into a key press only through an X input method, which it leaves out at
			// random ("Could not set X locale modifiers": it takes XSetLocaleModifiers' pointer as a bool).
			if (!escapeTyped)
				Assert.Inconclusive("Mono gave no key press for Escape: no X input method in this process");
			Assert.IsFalse(_grid.CurrentCell.IsEditing);
			Assert.AreEqual("B", _grid.Model[1, 1].CellValue);
			Assert.AreEqual("B", combo.SelectedValue);
		}
	}
}
