/*
 * Each test builds a form with a ComboBoxExt1, attaches a ComboDropGridAgent with SetDataProvider
 * and then Activate, and reads the resulting grid list back from combo.ListControl. JobsProvider
 * feeds the agent a fixed three-row table and raises DataSourceRequeried when Requery is called.
 * It is internal so that the grid cell renderer tests can build their combo cells on the same
 * rows. The heading test drives a real click and uses X11.Pump to wait for the popup and for the
 * list to resort.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using NUnit.Framework;
using Sage.AOF;
using Sage.Windows.Forms.AOF.Tests;
using Syncfusion.Windows.Forms.Grid;

namespace Sage.Windows.Forms.Shared.Tests
{
	/// <summary>
	/// The combo drop grid agent gives a combo a grid list of its provider's rows, sorted by the
	/// first column, with the provider's headings, sorts it again by a clicked heading, and keeps
	/// the combo's value when the provider requeries.
	/// </summary>
	[TestFixture]
	public class ComboDropGridAgentTests
	{
		/// <summary>
		/// Rows are added as B, A, C, so any sorting by the first column shows up as a change of
		/// order; Code is the value member the combo's value is taken from.
		/// </summary>
		internal class JobsProvider : IComboDropGridDataProvider
		{
			/// <summary>
			/// A public field so a test can add a row before calling Requery.
			/// </summary>
			public DataTable Table = new DataTable("Jobs");

			public JobsProvider()
			{
				Table.Columns.Add("Code");
				Table.Columns.Add("Name");
				Table.Rows.Add("B", "Barn");
				Table.Rows.Add("A", "Attic");
				Table.Rows.Add("C", "Cellar");
			}

			public DataTable GridDataSource { get { return Table; } }
			/// <summary>
			/// A new collection is built on every read; its first entry, Job, is what the heading
			/// of the list's first column must show.
			/// </summary>
			public StringCollection ColumnHeadings { get { StringCollection headings = new StringCollection(); headings.AddRange(new string[] { "Job", "Description" }); return headings; } }
			public StringCollection HiddenColumns { get { return new StringCollection(); } }
			public string MetaDataTableName { get { return "Jobs"; } }
			public string DefaultValueMember { get { return "Code"; } }
			public void Validate(object sender, CancelEventArgs e) { }
			public event EventHandler DataSourceRequeried;
			public int GetDefaultColumnWidth(string strColumn) { return 60; }
			public int GetMaxColumnWidth(string strColumn) { return 200; }
			public string Format(string text) { return text.ToUpper(); }
			public bool FindExact(string text) { return true; }
			/// <summary>
			/// Raising the event is what makes the agent reload the list; the test adds its row to
			/// Table before calling this.
			/// </summary>
			public void Requery() { DataSourceRequeried(this, EventArgs.Empty); }
			/// <summary>
			/// No comparer is given for any column, so sorting is left to the grid list.
			/// </summary>
			public IComparer GetComparer(string strColumnName) { return null; }
		}

		[Test]
		public void ComboListsProviderRowsSortedAndKeepsItsValueOnRequery()
		{
			Form form = new Form();
			ComboBoxExt1 combo = new ComboBoxExt1();
			combo.Name = "cboJob";
			form.Controls.Add(combo);
			form.Show();
			// The text is set before the agent is attached, so B is the value the later requery
			// has to keep.
			combo.Text = "B";
			JobsProvider provider = new JobsProvider();
			ComboDropGridAgent agent = new ComboDropGridAgent();
			agent.SetDataProvider(combo, provider);
			agent.Activate(new WorkingSet());

			GridListControl gridList = (GridListControl)combo.ListControl;
			Assert.AreEqual("Jobs", gridList.Name);
			// The provider's order B, A, C comes out as A, B, C in rows 1 to 3, sorted by the
			// first column.
			Assert.AreEqual(new string[] { "A", "B", "C" }, new string[] { gridList.Grid[1, 1].Text, gridList.Grid[2, 1].Text, gridList.Grid[3, 1].Text });
			// Row 0 is the heading row, so this reads the heading over the first column.
			Assert.AreEqual("Job", gridList.Grid.GetViewStyleInfo(0, 1).Text);

			// The added code 0 sorts ahead of A, so after the requery it must fill row 1 and the
			// list must have 4 rows.
			provider.Table.Rows.Add("0", "Office");
			provider.Requery();
			Assert.AreEqual(4, gridList.Grid.RowCount);
			Assert.AreEqual("0", gridList.Grid[1, 1].Text);
			Assert.AreEqual("B", combo.Text);
			Assert.AreEqual("B", combo.SelectedValue);
			form.Dispose();
		}

		[Test]
		public void AClickOnTheSortedHeadingTurnsTheOrder()
		{
			Form form = new Form();
			ComboBoxExt1 combo = new ComboBoxExt1();
			form.Controls.Add(combo);
			form.Show();
			ComboDropGridAgent agent = new ComboDropGridAgent();
			agent.SetDataProvider(combo, new JobsProvider());
			agent.Activate(new WorkingSet());
			GridControl list = ((GridListControl)combo.ListControl).Grid;
			// Opening the list is not immediate, so the pump waits until the popup container
			// reports that it is showing.
			combo.DroppedDown = true;
			X11.Pump(delegate { return combo.PopupContainer.IsShowing(); });
			// Row -1 is the heading row above column 0, the column the list is already sorted by.
			Rectangle heading = list.GetCellDisplayRectangle(0, -1, false);
			X11.Click(list.PointToScreen(new Point(heading.X + 10, heading.Y + heading.Height / 2)));
			// The list was ascending, so a click on the same heading turns it to C, B, A; the pump
			// waits until C reaches row 1.
			X11.Pump(delegate { return list[1, 1].Text == "C"; });
			Assert.AreEqual(new string[] { "C", "B", "A" }, new string[] { list[1, 1].Text, list[2, 1].Text, list[3, 1].Text });
			Assert.IsTrue(combo.PopupContainer.IsShowing());
			// The popup is closed as cancelled so that no selection from it reaches the combo
			// before the form goes.
			combo.PopupContainer.HidePopup(Syncfusion.Windows.Forms.PopupCloseType.Canceled);
			form.Dispose();
		}
	}
}
