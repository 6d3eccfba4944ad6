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
            Pump(() => Grid.IsHandleCreated && Grid.Rows.Count >= Table.DefaultView.Count);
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
            Pump(() => Form.ActiveForm == this);
            (focus ?? Grid).Focus();
        }

        // Types text into the focused control of the activated form ('\r' Return, '\t' Tab).
        public void Type(string text)
        {
            Activate(ActiveControl ?? Grid);
            X11.Type(this, text);
            Pump(() => false, 0.3);
        }

        // Presses one key with its modifiers (Keys.Control | Keys.C, Keys.F1...) on the activated form.
        public void Press(Keys keys, Control focus = null)
        {
            Activate(focus ?? ActiveControl ?? Grid);
            X11.Press(this, keys);
            Pump(() => false, 0.3);
        }

        // Runs the program's message loop (Application.Run: keys reach the dialog-key handling
        // there, not in Mono's DoEvents) until done, or for the given seconds at most.
        public static bool Pump(Func<bool> done, double seconds = 5)
        {
            DateTime end = DateTime.Now.AddSeconds(seconds);
            using (ApplicationContext loop = new ApplicationContext())
            using (Timer check = new Timer { Interval = 20 })
            {
                check.Tick += delegate
                {
                    if (done() || DateTime.Now > end)
                        loop.ExitThread();
                };
                check.Start();
                Application.Run(loop);
            }
            return done();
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
                Pump(() => false, 0.2);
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

    /// <summary>
    /// What a window manager and a user do on the Xvfb display: give a form the input focus
    /// (which makes it Form.ActiveForm), press keys and move the pointer.
    /// </summary>
    public static class X11
    {
        private const int KeyPressEvent = 2, KeyReleaseEvent = 3;
        private const int XK_Return = 0xff0d, XK_Tab = 0xff09, XK_Shift_L = 0xffe1, XK_Control_L = 0xffe3, XK_Alt_L = 0xffe9;

        private static int _time = 1;

        [StructLayout(LayoutKind.Sequential)]
        private struct XKeyEvent
        {
            public int type;
            public IntPtr serial;
            public int send_event;
            public IntPtr display, window, root, subwindow, time;
            public int x, y, x_root, y_root;
            public uint state, keycode;
            public int same_screen;
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 100)]
            public byte[] pad;
        }

        [DllImport("libX11")]
        private static extern IntPtr XOpenDisplay(IntPtr name);

        [DllImport("libX11")]
        private static extern int XSetInputFocus(IntPtr display, IntPtr window, int revertTo, IntPtr time);

        [DllImport("libX11")]
        private static extern IntPtr XDefaultRootWindow(IntPtr display);

        [DllImport("libX11")]
        private static extern int XWarpPointer(IntPtr display, IntPtr source, IntPtr destination, int sourceX, int sourceY, uint sourceWidth, uint sourceHeight, int x, int y);

        [DllImport("libX11")]
        private static extern byte XKeysymToKeycode(IntPtr display, IntPtr keysym);

        [DllImport("libX11")]
        private static extern int XSendEvent(IntPtr display, IntPtr window, bool propagate, IntPtr eventMask, ref XKeyEvent e);

        [DllImport("libX11")]
        private static extern int XSync(IntPtr display, bool discard);

        private static readonly IntPtr Display = XOpenDisplay(IntPtr.Zero);

        public static void Activate(Form form)
        {
            XSetInputFocus(Display, form.Handle, 2, IntPtr.Zero);
            XSync(Display, false);
        }

        public static void MovePointer(Point screen)
        {
            XWarpPointer(Display, IntPtr.Zero, XDefaultRootWindow(Display), 0, 0, 0, 0, screen.X, screen.Y);
            XSync(Display, false);
        }

        // Presses and lets go each key of the text, with Shift for capitals.
        public static void Type(Form form, string text)
        {
            foreach (char c in text)
                Press(form, char.IsUpper(c) ? Keys.Shift : Keys.None, c == '\r' ? XK_Return : c == '\t' ? XK_Tab : char.ToLowerInvariant(c));
            XSync(Display, false);
        }

        // Presses and lets go a key with its modifiers (Control, Shift, Alt).
        public static void Press(Form form, Keys keys)
        {
            Press(form, keys & Keys.Modifiers, KeySym(keys & Keys.KeyCode));
            XSync(Display, false);
        }

        private static void Press(Form form, Keys modifiers, int keysym)
        {
            int[] held = { (modifiers & Keys.Control) != 0 ? XK_Control_L : 0, (modifiers & Keys.Shift) != 0 ? XK_Shift_L : 0, (modifiers & Keys.Alt) != 0 ? XK_Alt_L : 0 };
            uint state = 0;
            for (int i = 0; i < held.Length; i++)
            {
                if (held[i] == 0)
                    continue;
                Key(form, KeyPressEvent, held[i], state);
                state |= i == 0 ? 4u : i == 1 ? 1u : 8u;
            }
            Key(form, KeyPressEvent, keysym, state);
            Key(form, KeyReleaseEvent, keysym, state);
            for (int i = held.Length - 1; i >= 0; i--)
            {
                if (held[i] == 0)
                    continue;
                state &= ~(i == 0 ? 4u : i == 1 ? 1u : 8u);
                Key(form, KeyReleaseEvent, held[i], state);
            }
        }

        // The X keysym of a Windows Forms key code.
        private static int KeySym(Keys key)
        {
            if (key >= Keys.A && key <= Keys.Z)
                return 'a' + (key - Keys.A);
            if (key >= Keys.D0 && key <= Keys.D9)
                return '0' + (key - Keys.D0);
            if (key >= Keys.F1 && key <= Keys.F12)
                return 0xffbe + (key - Keys.F1);
            switch (key)
            {
                case Keys.Return: return XK_Return;
                case Keys.Tab: return XK_Tab;
                case Keys.Escape: return 0xff1b;
                case Keys.Back: return 0xff08;
                case Keys.Delete: return 0xffff;
                case Keys.Space: return ' ';
                case Keys.Home: return 0xff50;
                case Keys.End: return 0xff57;
                case Keys.Left: return 0xff51;
                case Keys.Up: return 0xff52;
                case Keys.Right: return 0xff53;
                case Keys.Down: return 0xff54;
                default: throw new ArgumentException("no keysym for " + key);
            }
        }

        private static void Key(Form form, int type, int keysym, uint state)
        {
            XKeyEvent e = new XKeyEvent
            {
                type = type,
                display = Display,
                window = form.Handle,
                root = XDefaultRootWindow(Display),
                time = (IntPtr)(_time += 10),
                same_screen = 1,
                state = state,
                keycode = XKeysymToKeycode(Display, (IntPtr)keysym),
                pad = new byte[100]
            };
            XSendEvent(Display, form.Handle, true, (IntPtr)(type == KeyPressEvent ? 1 : 2), ref e);
        }
    }
}
