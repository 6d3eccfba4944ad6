/*
 * Builds a customer form with two help mechanisms and, with --demo, drives them automatically and
 * prints what each opens. CustomerForm's constructor lays out the fields with Field. It then
 * attaches a HelpProvider for the form topic and three field pages, and a WinHelpProvider bound to
 * the ledger group box. Main creates the form, and Demo queues steps that a timer starts running
 * once the form is shown. Each step is followed by a delayed PrintHelpWindows, which uses the
 * shared printed set to report only windows it has not reported before. When the queue is empty
 * the timer calls Application.Exit.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using AxSHDocVw;
using HelpViewers;
using mshtml;
using Sage.UI.Help;
using Sage.UI.WindowsAPI;
using HelpProvider = Sage.UI.Help.HelpProvider;

namespace HelpProviders
{
    /// <summary>
    /// A customer form with help. Sage.UI.Help's HelpProvider gives the form's help topic (Help
    /// button) from tsPath://Accounting.Help/Customers.chm and a "what's this" popup for the Name,
    /// Terms and Credit limit fields (F1) from its sibling CustomersContext.chm; WinHelpProvider
    /// gives WinHelp context help for the ledger account box (WinHelp button) and popups for its
    /// fields (F1), by the context IDs in their Tags. With --demo the program points at each field
    /// and presses F1 itself, clicks the buttons, prints the help windows each step opens, and
    /// closes.
    /// </summary>
    class CustomerForm : Form
    {
        /// <summary>
        /// Owns the HelpProvider made in the constructor, so disposing the form through Dispose
        /// also disposes the provider.
        /// </summary>
        readonly IContainer components = new Container();
        /// <summary>
        /// Internal so that Program's demo steps can focus these fields and click these buttons
        /// directly.
        /// </summary>
        internal readonly TextBox name = new TextBox(), limit = new TextBox(), account = new TextBox(), department = new TextBox();
        internal readonly ComboBox terms = new ComboBox();
        internal readonly Button helpButton = new Button(), winHelpButton = new Button();

        public CustomerForm()
        {
            Text = "Customer";
            ClientSize = new Size(400, 240);
            // Field's last argument is the row's y offset in the parent: rows at 12, 40 and 68 are
            // 28 pixels apart.
            Field(this, "Name", name, 12);
            Field(this, "Terms", terms, 40);
            terms.Items.AddRange(new object[] { "Net 30", "Net 60" });
            Field(this, "Credit limit", limit, 68);
            // The group box is the parent of Account and Department, so their offsets 20 and 48
            // are relative to the box rather than the form; the box is also what WinHelpProvider
            // is given below.
            GroupBox ledger = new GroupBox { Text = "Ledger account", Tag = "100", Bounds = new Rectangle(12, 100, 376, 86) };
            Controls.Add(ledger);
            Field(ledger, "Account", account, 20);
            Field(ledger, "Department", department, 48);
            account.Tag = "1";
            department.Tag = "2";
            helpButton.Text = "Help";
            helpButton.Bounds = new Rectangle(232, 200, 75, 26);
            winHelpButton.Text = "WinHelp";
            winHelpButton.Bounds = new Rectangle(313, 200, 75, 26);
            Controls.AddRange(new Control[] { helpButton, winHelpButton });

            HelpProvider help = new HelpProvider(components);
            help.Parent = this;
            help.FormHelpFile = "tsPath://Accounting.Help/Customers.chm";
            help.FormHelpTopicPage = "customer.htm";
            // Only Name, Terms and Credit limit get pages here; the two ledger fields are left to
            // the WinHelpProvider.
            help.SetHelpPage(name, "name.htm");
            help.SetHelpPage(terms, "terms.htm");
            help.SetHelpPage(limit, "limit.htm");
            // The handler captures the local help, so the provider stays reachable through the
            // button for as long as the handler is attached.
            helpButton.Click += delegate { help.ShowFormHelp(); };

            WinHelpProvider winHelp = new WinHelpProvider(ledger, "Customers.hlp");
            // Popup handlers are set only on the two boxes inside the group, matching the Tags set
            // on them above.
            winHelp.SetPopupHelpHandler(account);
            winHelp.SetPopupHelpHandler(department);
            winHelpButton.Click += delegate { winHelp.ShowHelp(); };
        }

        /// <summary>
        /// Adds an autosized caption at x 10, three pixels below the box so the texts line up, and
        /// places the box at x 100, 260 wide and 22 high; top 40 puts the label at y 43 and the box
        /// from y 40 to 62.
        /// </summary>
        static void Field(Control parent, string caption, Control box, int top)
        {
            parent.Controls.Add(new Label { Text = caption, Location = new Point(10, top + 3), AutoSize = true });
            box.Bounds = new Rectangle(100, top, 260, 22);
            parent.Controls.Add(box);
        }

        protected override void Dispose(bool disposing)
        {
            // Managed components are disposed only on an explicit Dispose, not on the finalizer
            // path.
            if (disposing)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
    }

    static class Program
    {
        [STAThread]
        static void Main(string[] args)
        {
            // The form is created before Demo so that Demo can hook its Shown event; nothing runs
            // until Application.Run starts the message loop.
            CustomerForm form = new CustomerForm();
            if (Array.IndexOf(args, "--demo") >= 0)
            {
                Demo(form);
            }
            Application.Run(form);
        }

        static void Demo(CustomerForm form)
        {
            Queue<KeyValuePair<string, Action>> steps = new Queue<KeyValuePair<string, Action>>();
            steps.Enqueue(Step("F1 in Name", () => PressF1(form.name)));
            steps.Enqueue(Step("F1 in Terms", () => PressF1(form.terms)));
            steps.Enqueue(Step("F1 in Account", () => PressF1(form.account)));
            steps.Enqueue(Step("Help button", () => form.helpButton.PerformClick()));
            steps.Enqueue(Step("WinHelp button", () => form.winHelpButton.PerformClick()));
            // Steps run 1500 ms apart; the 700 ms report timer each step starts fires inside that
            // gap, so each report prints before the next step begins.
            Timer timer = new Timer { Interval = 1500 };
            timer.Tick += delegate
            {
                // With five steps queued, the sixth tick, about 9 seconds after Shown, stops the
                // timer and exits.
                if (steps.Count == 0)
                {
                    timer.Stop();
                    Application.Exit();
                    return;
                }
                KeyValuePair<string, Action> step = steps.Dequeue();
                Console.WriteLine(step.Key + ":");
                step.Value();
                // Pumps pending messages now, so the posted WM_HELP or the click is handled before
                // the report timer is started.
                Application.DoEvents();
                Timer report = new Timer { Interval = 700 };
                // A new timer per step, stopped in its own handler so it fires exactly once.
                report.Tick += delegate { report.Stop(); PrintHelpWindows(); };
                report.Start();
            };
            // Starting on Shown means the fields have handles and screen positions before PressF1
            // uses them.
            form.Shown += delegate { timer.Start(); };
        }

        static KeyValuePair<string, Action> Step(string name, Action action)
        {
            return new KeyValuePair<string, Action>(name, action);
        }

        /// <summary>
        /// Points at the field and does what the keyboard driver does on F1: sends the field with
        /// the focus WM_HELP (SendKeys reaches no window here while no window manager activates one).
        /// </summary>
        static void PressF1(Control field)
        {
            field.Focus();
            // The centre is taken in client coordinates and converted to screen; for a 260 by 22
            // box that is client point (130, 11).
            Cursor.Position = field.PointToScreen(new Point(field.Width / 2, field.Height / 2));
            // Posting queues WM_HELP with both parameters zero; it is handled when the loop or the
            // tick's DoEvents pumps it.
            new Win32Window(field.Handle).PostMessage(WM_HELP, 0, 0);
        }

        /// <summary>
        /// The Win32 WM_HELP message number.
        /// </summary>
        const int WM_HELP = 0x0053;

        /// <summary>
        /// Every form already reported, kept across all steps and never emptied. On the first call
        /// it takes in the customer form itself, which matches no case below and so prints nothing.
        /// </summary>
        static readonly HashSet<Form> printed = new HashSet<Form>();

        /// <summary>
        /// Prints the help windows that the step opened.
        /// </summary>
        static void PrintHelpWindows()
        {
            foreach (Form open in Application.OpenForms)
            {
                // Add returns false for a form already in the set, so each window is reported
                // once, in the first step that finds it open.
                if (!printed.Add(open))
                {
                    continue;
                }
                if (open is HtmlHelpWindow)
                {
                    HtmlHelpWindow viewer = (HtmlHelpWindow)open;
                    Console.WriteLine("  HTML Help viewer, {0}, topic {1}: {2}", viewer.HelpFile, viewer.Topic, Text(viewer.Browser));
                }
                else if (open is PopupHelpWindow)
                {
                    // The popup's first child control is cast to the browser whose page text is
                    // printed.
                    Console.WriteLine("  what's-this popup at {0}, {1}: {2}", open.Location, open.Size, Text((AxWebBrowser)open.Controls[0]));
                }
                else if (open is WinHelpWindow)
                {
                    WinHelpWindow winHelp = (WinHelpWindow)open;
                    // A popup prints its location and a window prints "window"; the window name is
                    // added only when it is not null.
                    Console.WriteLine("  WinHelp {0}{1}: {2} of {3}", winHelp.Popup ? "popup at " + open.Location : "window", winHelp.WindowName != null ? " " + winHelp.WindowName : "", winHelp.Topic, winHelp.HelpFile);
                }
            }
        }

        /// <summary>
        /// Reads the page body through the MSHTML document and joins its lines with " / " so a
        /// topic prints on one line; with no document yet it returns "(nothing loaded)".
        /// </summary>
        static string Text(AxWebBrowser browser)
        {
            IHTMLDocument2 document = (IHTMLDocument2)browser.Document;
            return document != null ? document.body.innerText.Replace(Environment.NewLine, " / ") : "(nothing loaded)";
        }
    }
}
