using System;
using System.Collections;
using System.Collections.Specialized;
using System.Data;
using System.Drawing;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Sage.AOF;
using Sage.Messaging;
using Sage.Windows.Forms.AOF.Design;
using Syncfusion.Windows.Forms.Grid;

namespace Sage.Windows.Forms.AOF.Tests
{
    /// <summary>
    /// A host form as the agents expect one: a GridDataBoundGrid bound to a DataTable, and a
    /// GridAgentOrganizer that puts the grid and the column lists into a working set and activates
    /// the agents in the order given (GridFacilitiesAgent first). Show() shows it and waits until
    /// the grid shows its rows. The static helpers run the message loop, type keys through X
    /// (under Xvfb with no window manager) and answer the dialogs the agents show.
    /// </summary>
    public class TestGridForm : Form
    {
        public readonly GridDataBoundGrid Grid = new GridDataBoundGrid();
        public readonly WorkingSet WorkingSet = new WorkingSet();
        public readonly GridAgentOrganizer Organizer = new GridAgentOrganizer();
        public readonly DataTable Table;

        // Binds the grid to the table (or to dataSource, a view of it) and activates the agents;
        // control and required columns, when given, are the organizer's ControlColumns and
        // RequiredColumns; a bucket name gives the working set a SettingsCoordinator; values go
        // into the working set (under their keys) before the agents are activated. The grid's
        // working-set name is the agents' default, "Grid".
        public TestGridForm(DataTable table, IAgent[] agents, string[] controlColumns = null, string[] requiredColumns = null, object dataSource = null, string bucket = "", IDictionary values = null)
        {
            Table = table;
            ClientSize = new Size(520, 300);
            StartPosition = FormStartPosition.Manual;
            Location = new Point(20, 20);
            Grid.Dock = DockStyle.Fill;
            Controls.Add(Grid);
            // One bound column per table column, as the designer makes them (header = caption).
            foreach (DataColumn column in table.Columns)
                Grid.GridBoundColumns.Add(new GridBoundColumn { MappingName = column.ColumnName, HeaderText = column.Caption });
            Grid.DataSource = dataSource ?? table;

            if (values != null)
                foreach (DictionaryEntry value in values)
                    WorkingSet.AddValue((string)value.Key, value.Value);
            Organizer.BeginInit();
            Organizer.Grid = Grid;
            Organizer.workingSet = WorkingSet;
            Organizer.ControlColumns.AddRange(controlColumns ?? new string[0]);
            Organizer.RequiredColumns.AddRange(requiredColumns ?? new string[0]);
            Organizer.BucketName = bucket;
            Organizer.ActivationPipeline.AddRange(agents);
            // The organizer shows an agent's activation failure in a message box: it is closed
            // and thrown here.
            string failure = null;
            Answering(box => { failure = MessageText(box); box.Close(); }, Organizer.EndInit);
            if (failure != null)
                throw new InvalidOperationException(failure);
        }

        // A table of the given columns (all strings) and rows.
        public static DataTable MakeTable(string[] columns, params string[][] rows)
        {
            DataTable table = new DataTable("Items");
            foreach (string column in columns)
                table.Columns.Add(column);
            foreach (string[] row in rows)
                table.Rows.Add(row);
            table.AcceptChanges();
            return table;
        }

        public new void Show()
        {
            base.Show();
            X11.Pump(() => Grid.IsHandleCreated && Grid.Rows.Count >= Table.DefaultView.Count);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
                Organizer.Dispose();
            base.Dispose(disposing);
        }

        // The grid's text in grid cell row, column (1-based, as the agents count).
        public string CellText(int row, int column)
        {
            return Convert.ToString(Grid.Model[row, column].CellValue);
        }

        // Sends an agent command as a message on the working set's board (the agents' targets are
        // INSTANCE unless they say otherwise) and returns the replies' XML.
        public string Send(string messageId, WorkingSetScope scope = WorkingSetScope.INSTANCE)
        {
            return WorkingSet.MessageBoard(scope).SendMessage(new MessageTypeDescriptor(messageId).Xml, null);
        }

        // Gives the form the input focus through X (it becomes Form.ActiveForm) and focuses the grid.
        public void Activate(Control focus = null)
        {
            X11.Activate(this);
            X11.Pump(() => Form.ActiveForm == this);
            (focus ?? Grid).Focus();
        }

        // Types text into the focused control of the activated form ('\r' Return, '\t' Tab).
        public void Type(string text)
        {
            Activate(ActiveControl ?? Grid);
            X11.Type(this, text);
            X11.Pump(() => false, 0.3);
        }

        // Presses one key with its modifiers (Keys.Control | Keys.C, Keys.F1...) on the activated form.
        public void Press(Keys keys, Control focus = null)
        {
            Activate(focus ?? ActiveControl ?? Grid);
            X11.Press(this, keys);
            X11.Pump(() => false, 0.3);
        }

        // Runs action while every other form that opens (a dialog, a message box) is handed to
        // answer, once, on the message loop; answer closes it or drives it. Returns the forms seen.
        public static ArrayList Answering(Action<Form> answer, Action action)
        {
            ArrayList seen = new ArrayList();
            ArrayList before = new ArrayList(Application.OpenForms);
            using (Timer check = new Timer { Interval = 50 })
            {
                check.Tick += delegate
                {
                    foreach (Form open in new ArrayList(Application.OpenForms))
                    {
                        if (before.Contains(open) || seen.Contains(open) || !open.Visible)
                            continue;
                        seen.Add(open);
                        answer(open);
                    }
                };
                check.Start();
                action();
                X11.Pump(() => false, 0.2);
            }
            return seen;
        }

        // The text of Mono's message box (it draws its text, kept in msgbox_text); null for another form.
        public static string MessageText(Form form)
        {
            FieldInfo text = form.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance);
            return form.GetType().Name == "MessageBoxForm" && text != null ? (string)text.GetValue(form) : null;
        }
    }
}
