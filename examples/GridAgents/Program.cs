using System;
using System.Collections;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Sage.AOF;
using Sage.Messaging;
using Sage.Windows.Forms.AOF;
using Sage.Windows.Forms.AOF.Design;
using Syncfusion.Windows.Forms.Grid;

namespace GridAgents
{
    /// <summary>
    /// A host form for the grid agents: a grid bound to a DataTable of items, a GridAgentOrganizer
    /// that puts the grid, its control column (Id), required column (Name) and a settings
    /// coordinator into a working set and activates the agents in order, a FilterControl over the
    /// saved filters, and a menu that reaches each agent command as a message, enabled by its
    /// UpdateUI CommandState. The grid's context menu and keys reach the same commands. With the
    /// argument "orders" the grid shows a DataSet of orders and their lines as a hierarchy.
    /// </summary>
    class GridAgentsForm : Form
    {
        internal readonly GridDataBoundGrid grid = new GridDataBoundGrid();
        internal readonly WorkingSet workingSet = new WorkingSet();
        readonly GridAgentOrganizer organizer = new GridAgentOrganizer();
        readonly DataTable items = new DataTable("Items");

        public GridAgentsForm(bool orders)
        {
            Text = orders ? "Orders" : "Items";
            ClientSize = new Size(560, 330);
            StartPosition = FormStartPosition.Manual;
            Location = new Point(20, 20);
            grid.Dock = DockStyle.Fill;
            Controls.Add(grid);

            // GridFacilitiesAgent first: the others add their commands to its context menus.
            organizer.BeginInit();
            organizer.Grid = grid;
            organizer.workingSet = workingSet;
            organizer.BucketName = "GridAgentsExample";
            if (!orders)
            {
                organizer.ControlColumns.Add("Id");
                organizer.RequiredColumns.Add("Name");
            }
            organizer.ActivationPipeline.Add(new GridFacilitiesAgent());
            if (orders)
                organizer.ActivationPipeline.Add(Orders());
            else
            {
                Items();
                GridFillDownAgent fillDown = new GridFillDownAgent();
                fillDown.EnabledForColumns.AddRange(new[] { "City", "Price" });
                organizer.ActivationPipeline.AddRange(new Agent[]
                {
                    new GridCutCopyPasteAgent(), new GridUndoAgent(), new GridFilterAgent { InstanceName = "ItemFilters" },
                    new GridFindReplaceAgent(), fillDown, new GridFreezeColumnAgent(),
                    new GridShowHideColumnAgent(), new GridRowCommandsAgent()
                });
            }
            organizer.EndInit();

            if (!orders)
            {
                // The saved filters of the filter agent (its instance name), applied on choice.
                FilterControl filters = new FilterControl { Dock = DockStyle.Top };
                filters.EndInit();
                filters.TargetGrid = grid;
                filters.Coordinator = (SettingsCoordinator)workingSet.GetValue("SettingsCoordinator");
                filters.ControlColumns = organizer.ControlColumns;
                filters.FilterLocation = "ItemFilters";
                Controls.Add(filters);
                Controls.Add(Menu());
            }
        }

        // The items, their columns and the F1 help of the Name and City columns (WinHelp popups
        // of Items.hlp in tsPath://Accounting.Help).
        void Items()
        {
            foreach (string column in new[] { "Id", "Code", "Name", "City", "Price" })
                items.Columns.Add(column);
            items.Rows.Add("1", "A1", "Anvil", "Leeds", "120.00");
            items.Rows.Add("2", "B2", "Bolt", "York", "0.40");
            items.Rows.Add("3", "C3", "Chisel", "Leeds", "12.50");
            items.Rows.Add("4", "D4", "Drill", "Hull", "89.99");
            items.Rows.Add("5", "E5", "Emery cloth", "York", "3.20");
            items.AcceptChanges();
            foreach (DataColumn column in items.Columns)
                grid.GridBoundColumns.Add(new GridBoundColumn { MappingName = column.ColumnName, HeaderText = column.ColumnName });
            grid.DataSource = items;
            items.RowChanged += (sender, e) => Console.WriteLine("{0} row: {1}", e.Action, string.Join(", ", e.Row.ItemArray));
            items.RowDeleted += (sender, e) => Console.WriteLine("Deleted a row; {0} left", items.Rows.Cast<DataRow>().Count(r => r.RowState != DataRowState.Deleted));

            GridHelp help = new GridHelp { HelpFile = "Items.hlp" };
            help.ColumnHelp.Add(new ColumnHelp { ColumnName = "Name", HelpType = GridHelp.HelpFileType.WinHelp, MajorID = 1, MinorID = 10 });
            help.ColumnHelp.Add(new ColumnHelp { ColumnName = "City", HelpType = GridHelp.HelpFileType.WinHelp, MajorID = 1, MinorID = 20 });
            workingSet.AddValue("GridHelp", help);
        }

        // A DataSet of orders and their lines, for the hierarchy agent.
        GridHierarchyAgent Orders()
        {
            DataSet orders = new DataSet("Orders");
            DataTable order = orders.Tables.Add("Order");
            order.Columns.Add("OrderNo");
            order.Columns.Add("Customer");
            DataTable line = orders.Tables.Add("Line");
            line.Columns.Add("OrderNo");
            line.Columns.Add("Item");
            line.Columns.Add("Quantity");
            order.Rows.Add("100", "Acme Tools");
            order.Rows.Add("101", "Brill & Co");
            line.Rows.Add("100", "Anvil", "1");
            line.Rows.Add("100", "Bolt", "200");
            line.Rows.Add("101", "Chisel", "3");
            orders.Relations.Add("Lines", order.Columns["OrderNo"], line.Columns["OrderNo"]);
            foreach (DataColumn column in order.Columns)
                grid.GridBoundColumns.Add(new GridBoundColumn { MappingName = column.ColumnName, HeaderText = column.ColumnName });
            grid.DataSource = order;
            workingSet.AddValue("HierarchicalData", orders);
            GridHierarchyAgent hierarchy = new GridHierarchyAgent();
            hierarchy.Layouts.Add(new ArrayList { "OrderNo", "Customer" });
            hierarchy.Layouts.Add(new ArrayList { "Item", "Quantity" });
            return hierarchy;
        }

        // The agents' commands as messages; a menu's items are enabled by their UpdateUI state
        // as it opens.
        MenuStrip Menu()
        {
            MenuStrip menu = new MenuStrip();
            menu.Items.Add(Commands("&Edit", "Cut:GridCut", "Copy:GridCopy", "Paste:GridPaste", "Undo:GridUndo", "Redo:GridRedo", "Fill Down:FillDown", "Find:GridFind", "Replace:GridReplace"));
            menu.Items.Add(Commands("&Columns", "Lock Column:LockColumn", "Unlock Columns:UnlockColumn", "Hide Columns:HideColumns", "Show Columns:ShowColumns", "Hide/Show Columns...:HideShowColumnsDialog"));
            menu.Items.Add(Commands("&Rows", "Add New Row:AddNewRow", "Delete Rows:DeleteRows", "Filter...:Filter"));
            return menu;
        }

        ToolStripMenuItem Commands(string text, params string[] commands)
        {
            ToolStripMenuItem top = new ToolStripMenuItem(text);
            foreach (string command in commands)
            {
                string[] parts = command.Split(':');
                ToolStripMenuItem item = new ToolStripMenuItem(parts[0]) { Tag = parts[1] };
                item.Click += delegate { Send(parts[1]); };
                top.DropDownItems.Add(item);
            }
            top.DropDownOpening += delegate
            {
                foreach (ToolStripMenuItem item in top.DropDownItems)
                    item.Enabled = Enabled((string)item.Tag);
            };
            return top;
        }

        internal void Send(string command)
        {
            Console.WriteLine("> " + command);
            workingSet.MessageBoard(WorkingSetScope.INSTANCE).SendMessage(new MessageTypeDescriptor(command).Xml, null);
            Print();
        }

        // A command without an UpdateUI target is always enabled.
        internal bool Enabled(string command)
        {
            string reply = workingSet.MessageBoard(WorkingSetScope.INSTANCE).SendMessage(new MessageTypeDescriptor(command + "UpdateUI").Xml, null);
            return new MessageResponseCollection(reply).SuccessCount == 0 || CommandStateExtractor.GetCommandState(command + "UpdateUI", reply).Enabled;
        }

        internal void Print()
        {
            if (items.Columns.Count == 0)
                return;
            Console.WriteLine("  filter [{0}] frozen {1} hidden [{2}]", items.DefaultView.RowFilter, grid.Model.Cols.FrozenCount,
                string.Join(",", items.Columns.Cast<DataColumn>().Where(c => grid.Model.HideCols[grid.NameToColIndex(c.ColumnName)]).Select(c => c.ColumnName)));
            foreach (DataRowView row in items.DefaultView)
                Console.WriteLine("  " + string.Join(" | ", row.Row.ItemArray));
        }
    }

    static class Program
    {
        [STAThread]
        static void Main(string[] args)
        {
            GridAgentsForm form = new GridAgentsForm(args.Contains("orders"));
            form.Shown += delegate { form.Print(); };
            Application.Run(form);
        }
    }
}
