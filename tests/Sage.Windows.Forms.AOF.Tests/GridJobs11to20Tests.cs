using System;
using System.Collections;
using System.Collections.Specialized;
using System.ComponentModel.Design;
using System.Data;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using NUnit.Framework;
using Sage.AOF;
using Sage.Data.AOF;
using Syncfusion.Windows.Forms.Grid;

// Windows Forms under Mono keeps to the first thread that uses it: every fixture runs on the
// assembly's one STA thread, not on a thread of its own.
[assembly: Apartment(ApartmentState.STA)]

namespace Sage.Windows.Forms.AOF.Tests
{
    /// <summary>
    /// Jobs 11-20 of the grid agents on a grid in a host form under Xvfb: spell check (refused
    /// without its key), validation manager, column indicators, column saver, dynamic styles, key
    /// controls and read-only grid, the numeric edit cell, commands as messages; then the rules
    /// they rest on.
    /// </summary>
    [TestFixture, Apartment(ApartmentState.STA)]
    public class GridJobs11to20Tests
    {
        private static readonly string[] Columns = { "Id", "Code", "Name", "City" };

        private TestGridForm _form;

        [OneTimeSetUp]
        public void DataFolders()
        {
            // The data engine tests' system folders (tsPath://Accounting.Miscellaneous and
            // DefaultData) beside the test assembly, for the field metadata of job 17.
            string folder = Path.GetDirectoryName(typeof(GridJobs11to20Tests).Assembly.Location);
            File.WriteAllText(Path.Combine(folder, "GridJobs11to20.tsPaths.xml"),
                "<tsPaths><Path Name=\"Accounting.Miscellaneous\" Folder=\"TestData/Miscellaneous\" /><Path Name=\"Accounting.DefaultData\" Folder=\"TestData/DefaultData\" /></tsPaths>");
            typeof(Sage.Configuration.PathRegistrar).GetField("_paths", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, null);
            new Sage.Data.CRE.SystemSetUp().Install();
            // The formatting service's stored-procedure dlls, loaded by file name from
            // tsPath://Shared (the test folder), from their parts' build folders.
            foreach (string dll in new[] { "004_Sage/bin/Debug/Sage.Business.CRE.FormattingServiceSP.dll", "SageBusinessCREFormattingServiceSysSP/bin/Debug/Sage.Business.CRE.FormattingServiceSysSP.dll" })
            {
                string target = Path.Combine(folder, Path.GetFileName(dll));
                if (!File.Exists(target))
                    File.Copy(Path.Combine(folder, "../../../..", dll), target);
            }
        }

        [TearDown]
        public void CloseForm()
        {
            _form?.Dispose();
            _form = null;
        }

        private static DataTable Items()
        {
            return TestGridForm.MakeTable(Columns,
                new[] { "1", "A1", "Anvil", "Leeds" },
                new[] { "2", "B2", "Bolt", "York" },
                new[] { "3", "C3", "Chisel", "Leeds" },
                new[] { "4", "D4", "Drill", "Hull" });
        }

        // A form whose grid shows four items, with GridFacilitiesAgent first and the given agents after.
        private TestGridForm Show(params IAgent[] agents)
        {
            return Show(Items(), "GridJobs11to20", agents);
        }

        private TestGridForm Show(DataTable table, string bucket, params IAgent[] agents)
        {
            _form = new TestGridForm(table, new IAgent[] { new GridFacilitiesAgent() }.Concat(agents).ToArray(), new[] { "Id" }, bucket: bucket);
            _form.Show();
            return _form;
        }

        private GridDataBoundGrid Grid => _form.Grid;

        private int Col(string name) => Grid.NameToColIndex(name);

        // Job 11: the spell checker asks its engine for its licence; without a key the engine
        // refuses: the background checker does not start, and F7's dialog (reached here as its
        // message) does not open.
        [Test]
        public void Job11_SpellCheckIsRefusedWithoutItsKey()
        {
            Show(new GridSpellCheckerAgent { BackgroundCheckEnabled = false });
            string reply = _form.Send("SpellingDialog");
            StringAssert.Contains("licence key 0 was refused", reply);
            Assert.That(Application.OpenForms.Cast<Form>().Select(f => f.GetType().Name), Has.No.Member("SpellCheckerUI"));

            Exception background = Assert.Catch(() => new GridSpellCheckerAgent().Activate(_form.WorkingSet));
            StringAssert.Contains("licence key 0 was refused", Messages(background));
        }

        // The messages of an exception and of those inside it.
        private static string Messages(Exception e)
        {
            return e == null ? "" : e.Message + "\n" + Messages(e.InnerException);
        }

        // Job 12: a column error the data layer raises on a typed value brings the user back to
        // the cell with the message in a tip, and holds the current cell there.
        [Test]
        public void Job12_ValidationManagerShowsAColumnError()
        {
            Show();
            DataTableEventController controller = new DataTableEventController(_form.Table);
            controller.ColumnChangingHandlers("City").ColumnChangingOrChanged += (sender, e) =>
            {
                if (Convert.ToString(e.ProposedValue).Length < 3)
                    e.Row.SetColumnError(e.Column, "A city has three letters or more.");
                else
                    e.Row.ClearErrors();
            };
            _form.WorkingSet.AddValue("DataTableEventController", controller);
            GridValidationManagerAgent agent = new GridValidationManagerAgent();
            agent.Activate(_form.WorkingSet);
            try
            {
                Grid.CurrentCell.MoveTo(2, Col("City"));
                _form.Activate();
                _form.Type("Xy\r");
                Interop.HoverTool.ToolTipClass tip = (Interop.HoverTool.ToolTipClass)typeof(ValidationManagerBaseAgent).GetField("hoverTip", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(agent);
                X11.Pump(() => tip.IsVisible() == 1, 2);
                StringAssert.StartsWith("A city has three letters or more.", tip.Tip);
                Assert.That(Grid.CurrentCell.RowIndex, Is.EqualTo(2));
                Assert.That(Grid.CurrentCell.ColIndex, Is.EqualTo(Col("City")));
                Assert.That(_form.Table.Rows[1]["City"], Is.EqualTo("York"));
            }
            finally
            {
                agent.Dispose();
            }
        }

        // Job 13: the last frozen column gets a dash-dot-dot right border, the column before a
        // hidden one a dashed border.
        [Test]
        public void Job13_ColumnIndicators()
        {
            Show(new GridColumnIndicatorsAgent());
            Grid.Model.Cols.FreezeRange(1, Col("Code"));
            Grid.Model.HideCols[Col("City")] = true;
            Assert.That(Grid.Model.ColStyles[Col("Code")].Borders.Right.Style, Is.EqualTo(GridBorderStyle.DashDotDot));
            Assert.That(Grid.Model.ColStyles[Col("Name")].Borders.Right.Style, Is.EqualTo(GridBorderStyle.Dash));
            Assert.That(Grid.Model.ColStyles[Col("City")].Borders.Right.Style, Is.EqualTo(GridBorderStyle.None));
        }

        // The column indicators start on a grid without row headers (its column 0 hidden), and
        // the column before a hidden one still gets the dashed border.
        [Test]
        public void ColumnIndicatorsWithTheRowHeaderHidden()
        {
            _form = new TestGridForm(Items(), new IAgent[0], new[] { "Id" });
            _form.Show();
            Grid.Model.HideCols[0] = true;
            GridColumnIndicatorsAgent agent = new GridColumnIndicatorsAgent();
            try
            {
                agent.Activate(_form.WorkingSet);
                Grid.Model.HideCols[Col("City")] = true;
                Assert.That(Grid.Model.ColStyles[Col("Name")].Borders.Right.Style, Is.EqualTo(GridBorderStyle.Dash));
            }
            finally
            {
                agent.Dispose();
            }
        }

        // Job 14: the column layout (order, width, hidden, frozen) stored at the coordinator's
        // Save comes back on the next form with the same bucket.
        [Test]
        public void Job14_ColumnSaverRestoresTheLayout()
        {
            string bucket = "ColumnSaver" + Guid.NewGuid().ToString("N");
            Show(Items(), bucket, new GridColumnSaverAgent());
            Grid.Model.ColWidths[Col("Name")] = 140;
            Grid.Model.HideCols[Col("Code")] = true;
            Grid.Model.Cols.FreezeRange(1, 1);
            ((SettingsCoordinator)_form.WorkingSet.GetValue("SettingsCoordinator")).SaveSettings();
            _form.Dispose();

            Show(Items(), bucket, new GridColumnSaverAgent());
            Assert.That(Grid.Model.ColWidths[Col("Name")], Is.EqualTo(140));
            Assert.That(Grid.Model.HideCols[Col("Code")], Is.True);
            Assert.That(Grid.Model.Cols.FrozenCount, Is.EqualTo(1));
        }

        // Job 15: style criteria compiled at run time colour the rows they match.
        [Test]
        public void Job15_DynamicStylesColourMatchingRows()
        {
            GridStyleInfo yellow = new GridStyleInfo();
            yellow.BackColor = Color.Yellow;
            StyleFilter filter = new StyleFilter();
            filter.Style = yellow;
            filter.Criteria = "[City] == \"Leeds\"";
            GridDynamicStyleSetupAgent agent = new GridDynamicStyleSetupAgent();
            _form = new TestGridForm(Items(), new IAgent[] { new GridFacilitiesAgent(), new CriteriaAgent(new ArrayList { filter }), agent }, new[] { "Id" });
            _form.Show();
            Assert.That(Grid.Model[1, Col("Name")].BackColor, Is.EqualTo(Color.Yellow));
            Assert.That(Grid.Model[2, Col("Name")].BackColor, Is.Not.EqualTo(Color.Yellow));
            Assert.That(Grid.Model[3, Col("City")].BackColor, Is.EqualTo(Color.Yellow));
        }

        // Job 16: in a read-only grid typing finds the row by the current column (no sort column set) and edits nothing;
        // the key controls wrap Right at the last column to the next row.
        [Test]
        public void Job16_ReadOnlyGridAndKeyControls()
        {
            Show(new GridReadOnlyAgent { Grid = "Grid" });
            Grid.CurrentCell.MoveTo(1, Col("Name"));
            _form.Type("dr");
            Assert.That(Grid.CurrentCell.RowIndex, Is.EqualTo(4));
            Assert.That(_form.Table.Rows[3]["Name"], Is.EqualTo("Drill"));
            Assert.That(_form.Table.GetChanges(), Is.Null);
            _form.Dispose();

            Show(new GridKeyControlsAgent());
            Grid.CurrentCell.MoveTo(1, Grid.Model.ColCount);
            _form.Press(Keys.Right);
            Assert.That(Grid.CurrentCell.RowIndex, Is.EqualTo(2));
        }

        // Job 17: controls mapped to fields of a table in the data folder take their length,
        // caption and list from its metadata; the grid's columns too.
        [Test]
        public void Job17_ControlsTakeTheirFieldMetadata()
        {
            string root = Sage.Data.CRE.TestDataFolder.Make();
            Sage.Data.CRE.CurrentConnectionInfo.SetAccountingInfo(new Sage.Data.CRE.AccountingConnectionInfo(root));
            ControlInitializationAgent agent = new ControlInitializationAgent();
            try
            {
                DataTable table = TestGridForm.MakeTable(new[] { "CODE", "DESCRIPTION", "STATUS" }, new[] { "100", "Site work", "Open" });
                _form = new TestGridForm(table, new IAgent[] { new GridFacilitiesAgent() });
                TextBox description = new TextBox();
                Label caption = new Label { Text = "x" };
                ComboBox status = new ComboBox();
                _form.Controls.AddRange(new Control[] { description, caption, status });
                AgentControlExtender extender = new AgentControlExtender();
                foreach (Control control in new Control[] { description, caption, status, Grid })
                    extender.SetSourceTableName(control, Sage.Data.CRE.TestDataFolder.CostCodes);
                extender.SetMappingName(description, "DESCRIPTION");
                extender.SetMappingName(caption, "DESCRIPTION");
                extender.SetMappingName(status, "STATUS");
                _form.WorkingSet.AddValue("ControlExtender", extender);
                _form.WorkingSet.AddValue("ControlContainer", _form.Controls);
                agent.Activate(_form.WorkingSet);
                _form.Show();

                Assert.That(description.MaxLength, Is.EqualTo(30));
                Assert.That(caption.Text, Is.EqualTo("What the code is for"));
                Assert.That(ItemsOf(status), Is.EqualTo(new[] { "Open", "Closed" }));
                Assert.That(Grid.GridBoundColumns[1].StyleInfo.MaxLength, Is.EqualTo(30));
            }
            finally
            {
                agent.Dispose();
                _form?.Dispose();
                _form = null;
                Sage.Data.CRE.TestDataFolder.Remove(root);
            }
        }

        private static string[] ItemsOf(ComboBox box)
        {
            return box.Items.Cast<object>().Select(i => box.GetItemText(i)).ToArray();
        }

        // Job 18: a click on a button in another container first validates the field being left
        // (and is dropped while it fails); F1 in the field shows its help page with the
        // working set's parameters after '#'.
        [Test]
        public void Job18_ValidationControlAndHelpPageAugmentation()
        {
            Form form = new Form { ClientSize = new Size(300, 120), StartPosition = FormStartPosition.Manual, Location = new Point(20, 20) };
            UserControl fields = new UserControl { Bounds = new Rectangle(0, 0, 300, 60) };
            TextBox name = new TextBox { Bounds = new Rectangle(10, 10, 200, 22) };
            fields.Controls.Add(name);
            name.Validating += (sender, e) => e.Cancel = name.Text.Length == 0;
            Panel buttons = new Panel { Bounds = new Rectangle(0, 60, 300, 60) };
            Button save = new Button { Bounds = new Rectangle(10, 10, 80, 24), Text = "Save" };
            buttons.Controls.Add(save);
            int saved = 0;
            save.Click += delegate { saved++; };
            form.Controls.AddRange(new Control[] { fields, buttons });
            Sage.UI.Help.HelpProvider help = new Sage.UI.Help.HelpProvider();
            string chm = Path.GetFullPath(Path.Combine(TestContext.CurrentContext.TestDirectory, "../../../../examples/HelpProviders/help/Customers.chm"));
            help.SetHelpFile(name, chm);
            help.SetHelpPage(name, "name.htm");
            WorkingSet ws = new WorkingSet();
            ws.AddValue("HelpPageAugmentationAgent_Parameters", new Hashtable { { "Customer", "7" } });
            ValidationControlAgent validation = new ValidationControlAgent { TargetForm = form };
            HelpPageAugmentationAgent augmentation = new HelpPageAugmentationAgent { TargetForm = form, HelpProvider = help };
            try
            {
                form.Show();
                validation.Activate(ws);
                augmentation.Activate(ws);
                X11.Activate(form);
                X11.Pump(() => Form.ActiveForm == form);
                name.Focus();
                X11.Press(form, Keys.Space);
                X11.Press(form, Keys.Back);
                X11.Pump(() => false, 0.3);
                save.PerformClick();
                Assert.That(saved, Is.EqualTo(0), "the empty name stops the click");
                name.Text = "Ann";
                save.PerformClick();
                Assert.That(saved, Is.EqualTo(1));

                new Sage.UI.WindowsAPI.Win32Window(name.Handle).PostMessage(0x0053, 0, 0);
                HelpViewers.HtmlHelpWindow viewer = null;
                X11.Pump(() => (viewer = Application.OpenForms.OfType<HelpViewers.HtmlHelpWindow>().FirstOrDefault()) != null);
                Assert.That(viewer?.Topic, Is.EqualTo("name.htm#Customer=7"));
                viewer.Close();
            }
            finally
            {
                validation.Dispose();
                augmentation.Dispose();
                form.Dispose();
                help.Dispose();
            }
        }

        // Job 18 with a field whose validation throws on what was typed (the amount does not
        // parse): the click on the button in another container is dropped as for a failed check.
        [Test]
        public void ValidationThatThrowsStopsTheClick()
        {
            Form form = new Form { ClientSize = new Size(300, 120), StartPosition = FormStartPosition.Manual, Location = new Point(20, 20) };
            UserControl fields = new UserControl { Bounds = new Rectangle(0, 0, 300, 60) };
            TextBox amount = new TextBox { Bounds = new Rectangle(10, 10, 200, 22) };
            fields.Controls.Add(amount);
            amount.Validating += (sender, e) => decimal.Parse(amount.Text, System.Globalization.CultureInfo.InvariantCulture);
            Panel buttons = new Panel { Bounds = new Rectangle(0, 60, 300, 60) };
            Button save = new Button { Bounds = new Rectangle(10, 10, 80, 24), Text = "Save" };
            buttons.Controls.Add(save);
            int saved = 0;
            save.Click += delegate { saved++; };
            form.Controls.AddRange(new Control[] { fields, buttons });
            ValidationControlAgent validation = new ValidationControlAgent { TargetForm = form };
            try
            {
                form.Show();
                validation.Activate(new WorkingSet());
                X11.Activate(form);
                X11.Pump(() => Form.ActiveForm == form);
                amount.Focus();
                X11.Type(form, "12a");
                X11.Pump(() => false, 0.3);
                save.PerformClick();
                Assert.That(saved, Is.EqualTo(0), "12a stops the click");
                amount.Text = "12";
                save.PerformClick();
                Assert.That(saved, Is.EqualTo(1));
            }
            finally
            {
                validation.Dispose();
                form.Dispose();
            }
        }

        // Job 19: a NumericEdit cell drops letters as they are typed and shows the number in its format.
        [Test]
        public void Job19_NumericEditCell()
        {
            DataTable table = Items();
            table.Columns.Add("Price", typeof(decimal));
            table.Rows[0]["Price"] = 5m;
            table.AcceptChanges();
            _form = new TestGridForm(table, new IAgent[] { new GridFacilitiesAgent() }, new[] { "Id" });
            Grid.Model.CellModels.Add("NumericEdit", new NumericEditCellModel(Grid.Model));
            GridBoundColumn price = Grid.GridBoundColumns.Cast<GridBoundColumn>().First(c => c.MappingName == "Price");
            price.StyleInfo.CellType = "NumericEdit";
            price.StyleInfo.Format = "N2";
            _form.Show();
            Assert.That(Grid.Model[1, Col("Price")].FormattedText, Is.EqualTo("5.00"));

            Grid.CurrentCell.MoveTo(2, Col("Price"));
            _form.Activate();
            _form.Type("12x.5\r");
            Assert.That(table.Rows[1]["Price"], Is.EqualTo(12.5m));
            Assert.That(Grid.Model[2, Col("Price")].FormattedText, Is.EqualTo("12.50"));
        }

        // A NumericEdit cell with format N2 takes a pasted number with more decimals: it is
        // checked as rounded to the format (1234.567 as 1,234.57, without the group separator).
        [Test]
        public void NumericEditCellTakesANumberRoundedToItsFormat()
        {
            DataTable table = Items();
            table.Columns.Add("Price", typeof(decimal));
            table.AcceptChanges();
            _form = new TestGridForm(table, new IAgent[] { new GridFacilitiesAgent(), new GridCutCopyPasteAgent() }, new[] { "Id" });
            Grid.Model.CellModels.Add("NumericEdit", new NumericEditCellModel(Grid.Model));
            GridBoundColumn price = Grid.GridBoundColumns.Cast<GridBoundColumn>().First(c => c.MappingName == "Price");
            price.StyleInfo.CellType = "NumericEdit";
            price.StyleInfo.Format = "N2";
            _form.Show();

            Clipboard.SetText("1234.567");
            Grid.CurrentCell.MoveTo(1, Col("Price"));
            TestGridForm.Answering(box => box.Close(), () => _form.Press(Keys.Control | Keys.V));
            Assert.That(table.Rows[0]["Price"], Is.EqualTo(1234.567m));
            Assert.That(Grid.Model[1, Col("Price")].FormattedText, Is.EqualTo("1,234.57"));
        }

        // Job 20: every command's UpdateUI message answers with its CommandState, and a command
        // sent as a message does what its menu item does.
        [Test]
        public void Job20_CommandsAsMessages()
        {
            IAgent[] agents = { new GridCutCopyPasteAgent(), new GridUndoAgent(), new GridFillDownAgent(), new GridFreezeColumnAgent(), new GridShowHideColumnAgent(), new GridRowCommandsAgent(), new GridFindReplaceAgent() };
            Show(agents);
            Grid.CurrentCell.MoveTo(1, Col("Name"));
            Grid.Selections.Clear();
            Grid.Selections.Add(GridRangeInfo.Col(Col("Name")));
            foreach (IAgent agent in agents)
            {
                foreach (AgentTargetsAttribute targets in agent.GetType().GetCustomAttributes(typeof(AgentTargetsAttribute), true))
                {
                    foreach (string target in targets.TargetList.Cast<string>().Select(t => t.Trim()).Where(t => t.EndsWith("UpdateUI")))
                    {
                        string reply = _form.Send(target, targets.Scope);
                        StringAssert.Contains("CommandState", reply, target);
                    }
                }
            }
            Assert.That(State("LockColumnUpdateUI").Enabled, Is.True);
            Assert.That(State("UnlockColumnUpdateUI").Enabled, Is.False);
            _form.Send("LockColumn");
            Assert.That(Grid.Model.Cols.FrozenCount, Is.EqualTo(Col("Name")));
            Assert.That(State("UnlockColumnUpdateUI").Enabled, Is.True);
        }

        // The design parts' run-time half: MenuExtractor makes a bar item per command of the
        // organizer's agents from their Command* attributes, and the item's command, sent as a
        // message, runs; the controls 032's generator makes (bound, extended, with navigation
        // buttons) move through their table; BinderEngine lists a data folder's columns.
        [Test]
        public void DesignPartsRunTimeHalf()
        {
            System.ComponentModel.Container container;
            Syncfusion.Windows.Forms.Tools.XPMenus.BarManager bar = ExtractCopyMenus(1, out container);
            Syncfusion.Windows.Forms.Tools.XPMenus.BarItem item = bar.Items.Cast<Syncfusion.Windows.Forms.Tools.XPMenus.BarItem>().Single(i => i.ID == "gridCutCopyPasteAgent1_GridCopy");
            Assert.That(new object[] { item.Text, item.Shortcut, item.UpdateUIRequired, bar.Categories[item.CategoryIndex] }, Is.EqualTo(new object[] { "&Copy", Shortcut.CtrlC, true, "Grid" }));
            Assert.That(container.Components["gridCutCopyPasteAgent1_GridCopy"], Is.SameAs(item));
            Assert.That(bar.Items.Cast<Syncfusion.Windows.Forms.Tools.XPMenus.BarItem>().Select(i => i.ID), Has.No.Member("gridCutCopyPasteAgent1_GridCopyUpdateUI"));

            Grid.CurrentCell.MoveTo(2, Col("Name"));
            Grid.Selections.Clear();
            Grid.Selections.Add(GridRangeInfo.Cell(2, Col("Name")));
            _form.Send(item.ID.Substring(item.ID.IndexOf('_') + 1));
            Assert.That(Clipboard.GetText().TrimEnd('\r', '\n'), Is.EqualTo("Bolt"));

            TextBox name = new TextBox();
            Button next = new Button();
            _form.Controls.AddRange(new Control[] { name, next });
            name.DataBindings.Add("Text", _form.Table, "Name");
            AgentControlExtender extender = new AgentControlExtender();
            extender.SetMappingName(name, "Name");
            extender.SetTableName(name, "Items");
            extender.NextButtons.Add(new NavigationButton { Button = next, Table = "Items" });
            Assert.That(name.Text, Is.EqualTo("Bolt"), "the grid's current record");
            next.PerformClick();
            Assert.That(name.Text, Is.EqualTo("Chisel"));

            string root = Sage.Data.CRE.TestDataFolder.Make();
            Sage.Data.BinderEngine engine = new Sage.Data.BinderEngine();
            try
            {
                engine.TSDbConnection = Sage.Data.CRE.TestDataFolder.Connect(root);
                string[] columns = engine.GetColumns(Sage.Data.CRE.TestDataFolder.CostCodes, Sage.Data.BinderEngine.ConnectionType.Solvinor, true);
                Assert.That(columns, Has.Member(Sage.Data.CRE.TestDataFolder.CostCodes + ".DESCRIPTION"));
            }
            finally
            {
                engine.Disconnect(Sage.Data.BinderEngine.ConnectionType.Solvinor);
                Sage.Data.CRE.TestDataFolder.Remove(root);
            }
        }

        // MenuExtractor run a second time for the same agents and manager adds no second bar item
        // for a command whose item the first run made.
        [Test]
        public void MenuExtractorRunTwiceAddsEachCommandOnce()
        {
            System.ComponentModel.Container container;
            Syncfusion.Windows.Forms.Tools.XPMenus.BarManager bar = ExtractCopyMenus(2, out container);
            Assert.That(bar.Items.Cast<Syncfusion.Windows.Forms.Tools.XPMenus.BarItem>().Count(i => i.ID == "gridCutCopyPasteAgent1_GridCopy"), Is.EqualTo(1));
        }

        // A copy agent shown beside the organizer, both sited in a new container with a bar
        // manager, and MenuExtractor run on them the given number of times into the category Grid.
        private Syncfusion.Windows.Forms.Tools.XPMenus.BarManager ExtractCopyMenus(int runs, out System.ComponentModel.Container container)
        {
            GridCutCopyPasteAgent copy = new GridCutCopyPasteAgent();
            Show(copy);
            container = new System.ComponentModel.Container();
            container.Add(_form.Organizer, "gridAgentOrganizer1");
            container.Add(copy, "gridCutCopyPasteAgent1");
            Syncfusion.Windows.Forms.Tools.XPMenus.BarManager bar = new Syncfusion.Windows.Forms.Tools.XPMenus.BarManager();
            container.Add(bar, "barManager1");
            for (int run = 0; run < runs; run++)
            {
                using (Design.MenuExtractor extractor = new Design.MenuExtractor(_form.Organizer))
                {
                    extractor.Show();
                    ((ComboBox)extractor.Controls["MenuManagers"]).SelectedIndex = 0;
                    ((ComboBox)extractor.Controls["Categories"]).Text = "Grid";
                    ((Button)extractor.Controls["OK_Button"]).PerformClick();
                }
            }
            return bar;
        }

        // The organizer's designer on Mono's designer host (DesignSurface): Configure Grid's dialog,
        // answered as a developer does, gives the organizer its grid, working set, bucket and
        // pipeline (the agents checked, in the list's order) and each of those agents the grid's name.
        [Test]
        public void OrganizerDesignerConfiguresTheGrid()
        {
            using (DesignSurface surface = new DesignSurface())
            {
                surface.BeginLoad(typeof(Form));
                IDesignerHost host = (IDesignerHost)surface.GetService(typeof(IDesignerHost));
                GridDataBoundGrid grid = (GridDataBoundGrid)host.CreateComponent(typeof(GridDataBoundGrid), "itemsGrid");
                WorkingSet workingSet = (WorkingSet)host.CreateComponent(typeof(WorkingSet), "workingSet1");
                GridCutCopyPasteAgent copy = (GridCutCopyPasteAgent)host.CreateComponent(typeof(GridCutCopyPasteAgent), "copyAgent");
                GridUndoAgent undo = (GridUndoAgent)host.CreateComponent(typeof(GridUndoAgent), "undoAgent");
                Design.GridAgentOrganizer organizer = (Design.GridAgentOrganizer)host.CreateComponent(typeof(Design.GridAgentOrganizer), "organizer");
                DesignerVerb configure = host.GetDesigner(organizer).Verbs.Cast<DesignerVerb>().Single(verb => verb.Text == "Configure Grid...");

                ArrayList seen = TestGridForm.Answering(dialog =>
                {
                    Func<string, Control> find = name => dialog.Controls.Find(name, true).Single();
                    ((ComboBox)find("GridCombo")).SelectedItem = "itemsGrid";
                    ((ComboBox)find("WorkingSetCombo")).SelectedItem = "workingSet1";
                    find("BucketName").Text = "Items";
                    CheckedListBox agents = (CheckedListBox)find("AgentList");
                    agents.SetItemChecked(agents.Items.IndexOf("undoAgent"), true);
                    ((Button)find("OK_Button")).PerformClick();
                }, configure.Invoke);

                Assert.That(seen.Cast<Form>().Select(f => f.GetType().Name), Is.EqualTo(new[] { "AgentOrganizerForm" }));
                Assert.That(new object[] { organizer.Grid, organizer.GridName, organizer.workingSet, organizer.BucketName, organizer.SettingsCoordinatorName }, Is.EqualTo(new object[] { grid, "itemsGrid", workingSet, "Items", "Items" }));
                Assert.That(organizer.ActivationPipeline, Is.EqualTo(new object[] { undo }));
                Assert.That(new[] { undo.Grid, copy.Grid }, Is.EqualTo(new[] { "itemsGrid", "Grid" }));
            }
        }

        // Add Grid Help... on the facilities agent adds a GridHelp named after the help and the
        // grid, with a ColumnHelp per column; run again with the same name it adds nothing more,
        // and for an agent whose grid is not in the container it adds nothing.
        [Test]
        public void AddGridHelpTwiceAndWithoutItsGrid()
        {
            System.ComponentModel.Container container = new System.ComponentModel.Container();
            GridDataBoundGrid grid = new GridDataBoundGrid();
            grid.GridBoundColumns.Add(new GridBoundColumn { MappingName = "Code" });
            grid.GridBoundColumns.Add(new GridBoundColumn { MappingName = "Name" });
            container.Add(grid, "itemsGrid");
            GridFacilitiesAgent facilities = new GridFacilitiesAgent { Grid = "itemsGrid" };
            container.Add(facilities, "facilities");
            GridFacilitiesAgent other = new GridFacilitiesAgent { Grid = "ordersGrid" };
            container.Add(other, "other");

            AddGridHelp(facilities, "itemsHelp");
            AddGridHelp(facilities, "itemsHelp");
            AddGridHelp(other, "ordersHelp");
            Assert.That(container.Components.Cast<System.ComponentModel.IComponent>().Select(c => c.Site.Name).Where(n => n.Contains("Help")),
                Is.EquivalentTo(new[] { "columnHelp_itemsHelp_Code", "columnHelp_itemsHelp_Name", "itemsHelp_itemsGrid" }));
            Assert.That(((GridHelp)container.Components["itemsHelp_itemsGrid"]).ColumnHelp.Cast<ColumnHelp>().Select(h => h.ColumnName), Is.EqualTo(new[] { "Code", "Name" }));
            Assert.That(new[] { facilities.GridHelp, other.GridHelp }, Is.EqualTo(new[] { "itemsHelp", "ordersHelp" }));
            container.Dispose();
        }

        // The Add Grid Help dialog of the agent, answered with the help name and OK.
        private static void AddGridHelp(GridFacilitiesAgent agent, string name)
        {
            using (AddGridHelpDialog dialog = new AddGridHelpDialog(agent))
            {
                dialog.Show();
                dialog.Controls.Find("GridHelpName", true).Single().Text = name;
                ((Button)dialog.Controls.Find("OK_Button", true).Single()).PerformClick();
            }
        }

        // An organizer with no bucket yet is offered its own name as the bucket, and keeps it.
        [Test]
        public void OrganizerDesignerOffersTheOrganizersNameAsTheBucket()
        {
            using (DesignSurface surface = new DesignSurface())
            {
                surface.BeginLoad(typeof(Form));
                IDesignerHost host = (IDesignerHost)surface.GetService(typeof(IDesignerHost));
                host.CreateComponent(typeof(GridDataBoundGrid), "itemsGrid");
                Design.GridAgentOrganizer organizer = (Design.GridAgentOrganizer)host.CreateComponent(typeof(Design.GridAgentOrganizer), "organizer");
                DesignerVerb configure = host.GetDesigner(organizer).Verbs.Cast<DesignerVerb>().Single(verb => verb.Text == "Configure Grid...");
                string offered = null;
                TestGridForm.Answering(dialog =>
                {
                    offered = dialog.Controls.Find("BucketName", true).Single().Text;
                    ((ComboBox)dialog.Controls.Find("GridCombo", true).Single()).SelectedItem = "itemsGrid";
                    ((Button)dialog.Controls.Find("OK_Button", true).Single()).PerformClick();
                }, configure.Invoke);
                Assert.That(new object[] { offered, organizer.BucketName }, Is.EqualTo(new object[] { "organizer", "organizer" }));
            }
        }

        private CommandState State(string messageId)
        {
            string reply = _form.Send(messageId);
            return CommandStateExtractor.GetCommandState(messageId, reply);
        }

        // The layout stored as XML: a column the saved state does not know goes after the known
        // ones, which take their saved order.
        [Test]
        public void ColumnStateXmlOrdersTheColumns()
        {
            GridState state = new GridState { FrozenCount = 1 };
            state.Columns.Add(new ColState { DataName = "City", Location = 1, Width = 90 });
            state.Columns.Add(new ColState { DataName = "Name", Location = 2, Hidden = true });
            string xml = SettingsCoordinator.GenericSerialize(state);
            StringAssert.Contains("<ColState DataName=\"City\" Hidden=\"false\" Location=\"1\" Width=\"90\" />", xml);

            GridState read = (GridState)SettingsCoordinator.GenericDeserialize(xml, typeof(GridState));
            ColumnManager manager = new ColumnManager(read.Columns);
            ArrayList columns = new ArrayList(new[] { "Code", "Name", "City" }.Select(n => new GridBoundColumn { MappingName = n }).ToArray());
            columns.Sort(manager);
            Assert.That(columns.Cast<GridBoundColumn>().Select(c => c.MappingName), Is.EqualTo(new[] { "City", "Name", "Code" }));
            Assert.That(manager.GetState("Name").Hidden, Is.True);
            Assert.That(manager.GetState("Code").Location, Is.EqualTo(3));
        }

        // A criterion naming a column the grid lacks stops the style agent with the column's name.
        [Test]
        public void StyleCriteriaNamingNoColumnAreRefused()
        {
            StyleFilter filter = new StyleFilter();
            filter.Style = new GridStyleInfo();
            filter.Criteria = "[Town] == \"Leeds\"";
            Show(new CriteriaAgent(new ArrayList { filter }));
            Exception e = Assert.Catch(() => new GridDynamicStyleSetupAgent().Activate(_form.WorkingSet));
            StringAssert.Contains("Town is not a valid column", Messages(e));
        }

        // Puts the style criteria into the working set, as a host form does before the style agent starts.
        private class CriteriaAgent : Agent
        {
            private readonly ArrayList _criteria;

            public CriteriaAgent(ArrayList criteria)
            {
                _criteria = criteria;
            }

            protected override void OnActivate()
            {
                workingSet.AddValue("StyleCriteria", _criteria);
            }
        }
    }
}
