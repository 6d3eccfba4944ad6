using System;
using System.Collections;
using System.Data;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using NUnit.Framework;
using Sage.AOF;
using Syncfusion.Windows.Forms.Grid;

namespace Sage.Windows.Forms.AOF.Tests
{
    /// <summary>
    /// Jobs 1-10 of the grid agents on a grid in a host form under Xvfb: facilities, cut/copy/paste,
    /// undo/redo, filter, find/replace, fill down, freeze, show/hide, add/delete rows, hierarchy;
    /// then the rules they rest on.
    /// </summary>
    [TestFixture, Apartment(ApartmentState.STA)]
    public class GridJobs1to10Tests
    {
        private static readonly string[] Columns = { "Id", "Code", "Name", "City" };

        private TestGridForm _form;

        [TearDown]
        public void CloseForm()
        {
            _form?.Dispose();
            _form = null;
        }

        // A form whose grid shows four items, with GridFacilitiesAgent first and the given agents
        // after; Id is a control column, Name a required one.
        private TestGridForm Show(params IAgent[] agents)
        {
            return Show(null, agents);
        }

        private TestGridForm Show(IDictionary values, params IAgent[] agents)
        {
            DataTable table = TestGridForm.MakeTable(Columns,
                new[] { "1", "A1", "Anvil", "Leeds" },
                new[] { "2", "B2", "Bolt", "York" },
                new[] { "3", "C3", "Chisel", "Leeds" },
                new[] { "4", "D4", "Drill", "Hull" });
            _form = new TestGridForm(table, new IAgent[] { new GridFacilitiesAgent() }.Concat(agents).ToArray(), new[] { "Id" }, new[] { "Name" }, bucket: "GridJobsTests", values: values);
            _form.Show();
            return _form;
        }

        private GridDataBoundGrid Grid => _form.Grid;

        // The context menu item of the grid's current selection with this text (without '&').
        private MenuItem MenuItem(string text)
        {
            X11.Pump(() => Grid.ContextMenu != null && Grid.ContextMenu.MenuItems.Cast<MenuItem>().Any(i => i.Text.Replace("&", "") == text), 1);
            return Grid.ContextMenu.MenuItems.Cast<MenuItem>().First(i => i.Text.Replace("&", "") == text);
        }

        private void Select(GridRangeInfo range)
        {
            Grid.Selections.Clear();
            Grid.Selections.Add(range);
        }

        private string[] Column(string name)
        {
            int column = Grid.NameToColIndex(name);
            return Enumerable.Range(1, Grid.Rows.Count).Select(r => _form.CellText(r, column)).ToArray();
        }

        // Job 1: the control column is hidden, the required one can't be hidden, the context menu
        // follows the selection, and F1 in a column shows its help.
        [Test]
        public void Job01_Facilities()
        {
            GridHelp help = new GridHelp { HelpFile = "Items.hlp" };
            help.ColumnHelp.Add(new ColumnHelp { ColumnName = "Name", HelpType = GridHelp.HelpFileType.WinHelp, MajorID = 1, MinorID = 42 });
            Show(new Hashtable { { "GridHelp", help } }, new GridShowHideColumnAgent());
            Assert.That(Grid.Model.HideCols[Grid.NameToColIndex("Id")], Is.True, "control column");
            int name = Grid.NameToColIndex("Name");
            Grid.Model.HideCols[name] = true;
            Assert.That(Grid.Model.HideCols[name], Is.False, "required column");

            Select(GridRangeInfo.Col(Grid.NameToColIndex("City")));
            Assert.That(MenuItem("Hide Column").Enabled, Is.True);

            Grid.Selections.Clear();
            Grid.CurrentCell.MoveTo(2, name);
            ArrayList shown = TestGridForm.Answering(window => { }, () => _form.Press(Keys.F1));
            Form popup = shown.Cast<Form>().Single();
            Assert.That(popup.GetType().Name, Is.EqualTo("WinHelpWindow"));
            // WinHelp's context: the column's minor id 42 in the high word, its major id 1 in the low.
            Assert.That(popup.Controls[0].Text, Does.StartWith("Context " + (42 << 16 | 1)));
            Assert.That(popup.Text, Does.Contain("Items.hlp"));
            popup.Close();
        }

        // Job 2: two cells copied with Ctrl+C and pasted with Ctrl+V onto another row.
        [Test]
        public void Job02_CopyPaste()
        {
            Show(new GridCutCopyPasteAgent(), new GridUndoAgent());
            int code = Grid.NameToColIndex("Code");
            Grid.CurrentCell.MoveTo(1, code);
            Select(GridRangeInfo.Cells(1, code, 1, code + 1));
            _form.Press(Keys.Control | Keys.C);
            Assert.That(Clipboard.GetText().TrimEnd('\r', '\n'), Is.EqualTo("A1\tAnvil"));

            Grid.Selections.Clear();
            Grid.CurrentCell.MoveTo(3, code);
            _form.Press(Keys.Control | Keys.V);
            Assert.That(_form.Table.Rows[2]["Code"], Is.EqualTo("A1"));
            Assert.That(_form.Table.Rows[2]["Name"], Is.EqualTo("Anvil"));
        }
        // Job 3: a typed change undone with Ctrl+Z and redone with Ctrl+Y.
        [Test]
        public void Job03_UndoRedo()
        {
            Show(new GridUndoAgent());
            Grid.CurrentCell.MoveTo(2, Grid.NameToColIndex("Name"));
            _form.Type("Brace\r");
            Assert.That(_form.Table.Rows[1]["Name"], Is.EqualTo("Brace"));
            _form.Press(Keys.Control | Keys.Z);
            Assert.That(_form.Table.Rows[1]["Name"], Is.EqualTo("Bolt"));
            _form.Press(Keys.Control | Keys.Y);
            Assert.That(_form.Table.Rows[1]["Name"], Is.EqualTo("Brace"));
        }

        // Job 4: Ctrl+L opens the filters; a new filter "City = Leeds" is made and applied, saved
        // for the FilterControl, which offers it and takes it off again.
        [Test]
        public void Job04_Filter()
        {
            GridFilterAgent filter = new GridFilterAgent { InstanceName = "Job04Filter" + DateTime.Now.Ticks };
            Show(filter);
            TestGridForm.Answering(dialog =>
            {
                if (dialog.GetType().Name == "FilterManagerDialog")
                    dialog.BeginInvoke((Action)(() =>
                    {
                        Button(dialog, "NewButton").PerformClick();
                        Button(dialog, "OkButton").PerformClick();
                    }));
                else if (dialog.GetType().Name == "FilterDialog")
                {
                    Field<TextBox>(dialog, "FilterName").Text = "Leeds only";
                    Field<TextBox>(dialog, "FilterName").Focus();
                    GridDataBoundGrid rows = Field<GridDataBoundGrid>(dialog, "FilterGrid");
                    rows.Model[1, 2].CellValue = "City";
                    rows.Model[1, 3].CellValue = "=";
                    rows.Model[1, 4].CellValue = "Leeds";
                    dialog.BeginInvoke((Action)(() =>
                    {
                        // OK takes the focus from the name first, as a click does.
                        Button(dialog, "okButton").Focus();
                        Button(dialog, "okButton").PerformClick();
                    }));
                }
            }, () => _form.Press(Keys.Control | Keys.L));
            Assert.That(_form.Table.DefaultView.RowFilter, Is.EqualTo(" City = 'Leeds' "));
            Assert.That(Grid.Rows.Count, Is.EqualTo(2));

            SettingsCoordinator dbgc = (SettingsCoordinator)_form.WorkingSet.GetValue("SettingsCoordinator");
            // As the designer makes it: the saved filters load once the coordinator and location are set after EndInit.
            FilterControl control = new FilterControl();
            control.EndInit();
            control.TargetGrid = Grid;
            control.Coordinator = (SettingsCoordinator)_form.WorkingSet.GetValue("SettingsCoordinator");
            control.FilterLocation = filter.InstanceName;
            _form.Controls.Add(control);
            ComboBox saved = control.Controls.OfType<ComboBox>().Single();
            Assert.That(saved.Items.Cast<object>().Select(o => o.ToString()).ToArray(), Is.EqualTo(new[] { Filters.NOFILTER, "Leeds only" }));
            saved.SelectedIndex = 0;
            Assert.That(_form.Table.DefaultView.RowFilter, Is.EqualTo(""));
            Assert.That(Grid.Rows.Count, Is.EqualTo(4));
        }

        // Job 5: Ctrl+R opens Find/Replace on its Replace tab; Replace All changes every "Leeds".
        [Test]
        public void Job05_FindReplace()
        {
            Show(new GridFindReplaceAgent());
            Grid.CurrentCell.MoveTo(1, Grid.NameToColIndex("City"));
            Form dialog = null;
            TestGridForm.Answering(open => dialog = dialog ?? (open.GetType().Name == "FindReplaceDialog" ? open : null), () => _form.Press(Keys.Control | Keys.R));
            Assert.That(dialog, Is.Not.Null);
            TabControl tabs = dialog.Controls.OfType<TabControl>().Single();
            Assert.That(tabs.SelectedTab.Text, Is.EqualTo("Replace"));
            Control panel = tabs.SelectedTab.Controls[0];
            Field<TextBox>(panel, "FindTextBox").Text = "Leeds";
            Field<TextBox>(panel, "ReplaceText").Text = "Ripon";
            TestGridForm.Answering(done => done.Close(), () => Button(panel, "ReplaceAll").PerformClick());
            dialog.Close();
            Assert.That(Column("City"), Is.EqualTo(new[] { "Ripon", "York", "Ripon", "Hull" }));
        }

        // Replace without Match case changes the found cell whatever its case, in part of the
        // field and in the whole field.
        [Test]
        public void ReplaceWithoutMatchCaseChangesTheFoundCell()
        {
            Show(new GridFindReplaceAgent());
            int city = Grid.NameToColIndex("City");
            Grid.CurrentCell.MoveTo(1, city);
            Form dialog = null;
            TestGridForm.Answering(open => dialog = dialog ?? (open.GetType().Name == "FindReplaceDialog" ? open : null), () => _form.Send("GridReplace"));
            Control panel = dialog.Controls.OfType<TabControl>().Single().SelectedTab.Controls[0];
            Field<TextBox>(panel, "FindTextBox").Text = "leeds";
            Field<TextBox>(panel, "ReplaceText").Text = "Ripon";
            TestGridForm.Answering(done => done.Close(), () => Button(panel, "ReplaceOnce").PerformClick());
            Assert.That(Column("City"), Is.EqualTo(new[] { "Ripon", "York", "Leeds", "Hull" }));
            Assert.That(Grid.CurrentCell.RowIndex, Is.EqualTo(3), "found next");

            Field<ComboBox>(panel, "MatchCombo").Text = "Whole field";
            TestGridForm.Answering(done => done.Close(), () => Button(panel, "ReplaceOnce").PerformClick());
            dialog.Close();
            Assert.That(Column("City"), Is.EqualTo(new[] { "Ripon", "York", "Ripon", "Hull" }));
        }

        // Job 6: Ctrl+D copies the first selected cell of a column down the selection.
        [Test]
        public void Job06_FillDown()
        {
            GridFillDownAgent fillDown = new GridFillDownAgent();
            fillDown.EnabledForColumns.Add("City");
            Show(fillDown, new GridUndoAgent());
            int city = Grid.NameToColIndex("City");
            Grid.CurrentCell.MoveTo(2, city);
            Select(GridRangeInfo.Cells(2, city, 4, city));
            X11.Pump(() => false, 0.3);
            _form.Press(Keys.Control | Keys.D);
            Assert.That(Column("City"), Is.EqualTo(new[] { "Leeds", "York", "York", "York" }));
            _form.Press(Keys.Control | Keys.Z);
            Assert.That(Column("City"), Is.EqualTo(new[] { "Leeds", "York", "Leeds", "Hull" }));
        }

        // Job 7: Lock Column on a column freezes it and those before it; Unlock All Columns frees them.
        [Test]
        public void Job07_FreezeUnfreeze()
        {
            Show(new GridFreezeColumnAgent());
            Select(GridRangeInfo.Col(Grid.NameToColIndex("Name")));
            MenuItem("Lock Column").PerformClick();
            Assert.That(Grid.Model.Cols.FrozenCount, Is.EqualTo(Grid.NameToColIndex("Name")));
            Select(GridRangeInfo.Col(Grid.NameToColIndex("City")));
            MenuItem("Unlock All Columns").PerformClick();
            Assert.That(Grid.Model.Cols.FrozenCount, Is.EqualTo(0));
        }

        // Job 8: Hide Column on a column, then Show Hidden Columns on the table: the control column stays hidden.
        [Test]
        public void Job08_ShowHideColumns()
        {
            Show(new GridShowHideColumnAgent());
            int city = Grid.NameToColIndex("City");
            Select(GridRangeInfo.Col(city));
            MenuItem("Hide Column").PerformClick();
            Assert.That(Grid.Model.HideCols[city], Is.True);
            Select(GridRangeInfo.Table());
            MenuItem("Show Hidden Columns").PerformClick();
            Assert.That(Grid.Model.HideCols[city], Is.False);
            Assert.That(Grid.Model.HideCols[Grid.NameToColIndex("Id")], Is.True);
        }

        // Job 9: Ctrl+N goes to the append row, typing there adds an item; Delete on a selected
        // row asks, and Yes deletes it.
        [Test]
        public void Job09_AddDeleteRows()
        {
            Show(new GridRowCommandsAgent());
            Grid.CurrentCell.MoveTo(1, Grid.NameToColIndex("Code"));
            Select(GridRangeInfo.Row(1));
            Assert.That(MenuItem("Add New Row").Enabled, Is.True);
            _form.Press(Keys.Control | Keys.N);
            Assert.That(Grid.CurrentCell.RowIndex, Is.EqualTo(5));
            _form.Type("E5\r");
            _form.Press(Keys.Up);
            Assert.That(_form.Table.Rows.Count, Is.EqualTo(5));
            Assert.That(_form.Table.Rows[4]["Code"], Is.EqualTo("E5"));

            Grid.CurrentCell.MoveTo(2, 2);
            Select(GridRangeInfo.Row(2));
            Assert.That(MenuItem("Delete Row").Enabled, Is.True);
            string asked = null;
            TestGridForm.Answering(box => { asked = TestGridForm.MessageText(box); box.DialogResult = DialogResult.Yes; }, () => _form.Press(Keys.Delete));
            Assert.That(asked, Is.EqualTo("Delete the selected rows?"));
            Assert.That(_form.Table.Rows.Cast<DataRow>().Where(r => r.RowState != DataRowState.Deleted).Select(r => r["Code"]), Is.EqualTo(new[] { "A1", "C3", "D4", "E5" }));
        }

        // Job 10: a DataSet of orders and their lines shows as a hierarchy: each order with its lines below.
        [Test]
        public void Job10_HierarchyFromDataSet()
        {
            DataSet orders = new DataSet("Orders");
            DataTable order = orders.Tables.Add("Order");
            order.Columns.Add("OrderNo");
            order.Columns.Add("Customer");
            DataTable line = orders.Tables.Add("Line");
            line.Columns.Add("OrderNo");
            line.Columns.Add("Item");
            order.Rows.Add("100", "Acme");
            order.Rows.Add("101", "Brill");
            line.Rows.Add("100", "Anvil");
            line.Rows.Add("100", "Bolt");
            line.Rows.Add("101", "Chisel");
            orders.Relations.Add("Lines", order.Columns["OrderNo"], line.Columns["OrderNo"]);
            GridHierarchyAgent hierarchy = new GridHierarchyAgent();
            hierarchy.Layouts.Add(new ArrayList { "OrderNo", "Customer" });
            hierarchy.Layouts.Add(new ArrayList { "Item" });
            _form = new TestGridForm(order, new IAgent[] { new GridFacilitiesAgent(), hierarchy }, values: new Hashtable { { "HierarchicalData", orders } });
            _form.Show();
            X11.Pump(() => Grid.Rows.Count >= 5);
            Assert.That(Enumerable.Range(1, Grid.Rows.Count).Select(r => _form.CellText(r, 1) + "/" + _form.CellText(r, 2)),
                Is.EqualTo(new[] { "100/Acme", "Anvil/", "Bolt/", "101/Brill", "Chisel/" }));
        }

        // Filter criteria: the first condition takes no And/Or, a condition without one after the
        // first and an unfinished one are dropped, quotes in a value are doubled.
        [Test]
        public void FilterCriteriaSkipIncompleteConditions()
        {
            Filter filter = new Filter();
            filter.FilterRows.Add(new FilterRow { AndOr = "Or", ColumnName = "City", Test = "=", Value = "Leeds" });
            filter.FilterRows.Add(new FilterRow { ColumnName = "Name", Test = "=", Value = "Bolt" });
            filter.FilterRows.Add(new FilterRow { AndOr = "And", ColumnName = "Name", Test = "LIKE", Value = "O'B%" });
            filter.FilterRows.Add(new FilterRow { AndOr = "Or", ColumnName = "Code", Test = "=" });
            Assert.That(filter.GetSelectionCriteria(), Is.EqualTo(" City = 'Leeds' And Name LIKE 'O''B%' "));
        }

        // Paste: refused when the first target cell is read-only; past the last row it appends
        // rows, which one undo takes away again.
        [Test]
        public void PasteRefusesReadOnlyCellsAndAppendsPastTheLastRow()
        {
            Show(new GridCutCopyPasteAgent(), new GridUndoAgent());
            int code = Grid.NameToColIndex("Code");
            Clipboard.SetText("X1\tXylo\r\nY2\tYoke\r\n");
            Grid.GridBoundColumns["Code"].StyleInfo.ReadOnly = true;
            Grid.CurrentCell.MoveTo(4, code);
            _form.Press(Keys.Control | Keys.V);
            Assert.That(_form.Table.Rows[3]["Code"], Is.EqualTo("D4"));

            Grid.GridBoundColumns["Code"].StyleInfo.ReadOnly = false;
            _form.Press(Keys.Control | Keys.V);
            X11.Pump(() => false, 1);
            Assert.That(Column("Code"), Is.EqualTo(new[] { "A1", "B2", "C3", "X1", "Y2" }));
            _form.Press(Keys.Control | Keys.Z);
            Assert.That(Column("Code"), Is.EqualTo(new[] { "A1", "B2", "C3", "D4" }));
            Assert.That(_form.Table.Rows.Count, Is.EqualTo(4));
        }

        // Undo de-duplication: changes of one cell in a row make one undo step back to its first
        // value; a change of another cell is a step of its own.
        [Test]
        public void UndoCollapsesRepeatedChangesOfOneCell()
        {
            Show(new GridUndoAgent());
            int name = Grid.NameToColIndex("Name"), city = Grid.NameToColIndex("City");
            Grid.Model[2, name].CellValue = "Brace";
            Grid.Model[2, name].CellValue = "Bracket";
            Grid.Model[3, city].CellValue = "Ripon";
            Assert.That(Grid.Model.CommandStack.UndoStack.Count, Is.EqualTo(2));
            _form.Send("GridUndo");
            Assert.That(_form.CellText(3, city), Is.EqualTo("Leeds"));
            _form.Send("GridUndo");
            Assert.That(_form.CellText(2, name), Is.EqualTo("Bolt"));
        }

        // Show Hidden Columns on the table is offered when the hidden column is the last one
        // (the control column Id aside).
        [Test]
        public void ShowHiddenColumnsCountsTheLastColumn()
        {
            Show(new GridShowHideColumnAgent());
            Grid.Model.HideCols[Grid.NameToColIndex("City")] = true;
            Select(GridRangeInfo.Table());
            // Waits until the facilities agent has taken the table selection.
            MenuItem("Show Hidden Columns");
            string reply = _form.Send("ShowColumnsUpdateUI");
            Assert.That(CommandStateExtractor.GetCommandState("ShowColumnsUpdateUI", reply).Enabled, Is.True);
            Assert.That(MenuItem("Show Hidden Columns").Enabled, Is.True);
        }

        // FilterControl on a grid bound to a DataView: the saved filter chosen filters the view.
        // When the filters change, a control whose location has none saved yet keeps offering
        // "<<No Filter>>", and a control that was closed no longer filters.
        [Test]
        public void FilterControlFiltersADataViewAndFollowsChangedFilters()
        {
            DataTable table = TestGridForm.MakeTable(Columns,
                new[] { "1", "A1", "Anvil", "Leeds" },
                new[] { "2", "B2", "Bolt", "York" },
                new[] { "3", "C3", "Chisel", "Leeds" });
            DataView view = new DataView(table);
            _form = new TestGridForm(table, new IAgent[] { new GridFacilitiesAgent() }, new[] { "Id" }, dataSource: view, bucket: "GridJobsTests");
            _form.Show();
            SettingsCoordinator coordinator = (SettingsCoordinator)_form.WorkingSet.GetValue("SettingsCoordinator");
            string location = "FilterControl" + Guid.NewGuid().ToString("N");
            Filter leeds = new Filter { Name = "Leeds only" };
            leeds.FilterRows.Add(new FilterRow { ColumnName = "City", Test = "=", Value = "Leeds" });
            Filters saved = new Filters();
            saved.FilterList.Add(leeds);
            coordinator.Store(location, saved, true);

            FilterControl control = NewFilterControl(coordinator, location);
            control.Controls.OfType<ComboBox>().Single().SelectedIndex = 1;
            Assert.That(view.RowFilter, Is.EqualTo(" City = 'Leeds' "));
            Assert.That(Grid.Rows.Count, Is.EqualTo(2));

            FilterControl empty = NewFilterControl(coordinator, location + "New");
            control.Dispose();
            view.RowFilter = "";
            Filters.FireFiltersChanged();
            Assert.That(empty.Controls.OfType<ComboBox>().Single().Items.Cast<object>(), Is.EqualTo(new[] { Filters.NOFILTER }));
            Assert.That(view.RowFilter, Is.EqualTo(""), "the closed control");
        }

        // A FilterControl as the designer makes it, on the form, over the grid, its saved filters at location.
        private FilterControl NewFilterControl(SettingsCoordinator coordinator, string location)
        {
            FilterControl control = new FilterControl();
            control.EndInit();
            control.TargetGrid = Grid;
            control.Coordinator = coordinator;
            control.FilterLocation = location;
            _form.Controls.Add(control);
            return control;
        }

        private static T Field<T>(Control owner, string name)
        {
            return (T)owner.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(owner);
        }

        private static Button Button(Control owner, string name)
        {
            return Field<Button>(owner, name);
        }
    }
}
