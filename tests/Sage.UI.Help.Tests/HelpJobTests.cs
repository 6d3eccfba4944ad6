using System;
using System.Collections;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using AxSHDocVw;
using HelpViewers;
using mshtml;
using NUnit.Framework;
using Sage.Configuration;
using Sage.UI.WindowsAPI;

namespace Sage.UI.Help
{
    /// <summary>
    /// The help jobs on a form of fields shown under Xvfb, with the example's help files as
    /// tsPath://Accounting.Help: form help reaching the HTML Help viewer stand-in with the file and
    /// topic, "what's this" popups (F1) showing their topic's text, WinHelp context and popup help,
    /// closing the HTML Help viewers; then the rules they rest on.
    /// </summary>
    [TestFixture, Apartment(ApartmentState.STA)]
    public class HelpJobTests
    {
        /// <summary>
        /// These are the Win32 message codes for a help request and a key press.
        /// </summary>
        private const int WM_HELP = 0x0053, WM_KEYDOWN = 0x0100;
        private const string Help = "tsPath://Accounting.Help/";

        private Form _form;
        private TextBox _name, _limit, _account;
        private GroupBox _ledger;
        private HelpProvider _help;

        [SetUp]
        public void ShowForm()
        {
            _form = new Form { ClientSize = new Size(300, 200), StartPosition = FormStartPosition.Manual, Location = new Point(40, 40) };
            _name = Field(_form, 10);
            _limit = Field(_form, 40);
            // The group box's Tag "100" and the account field's Tag "2" are the values the WinHelp
            // test expects to see combined into context numbers.
            _ledger = new GroupBox { Bounds = new Rectangle(10, 80, 280, 100), Tag = "100" };
            _form.Controls.Add(_ledger);
            _account = Field(_ledger, 20);
            _account.Tag = "2";
            _help = new HelpProvider();
            _help.Parent = _form;
            _help.FormHelpFile = Help + "Customers.chm";
            _help.FormHelpTopicPage = "customer.htm";
            _form.Show();
            // The test waits through Pump until the form reports Visible before any help is
            // triggered.
            Pump(() => _form.Visible);
        }

        [TearDown]
        public void CloseForms()
        {
            // Copied into an ArrayList first, because closing and disposing forms changes
            // Application.OpenForms while it is being walked.
            foreach (Form open in new ArrayList(Application.OpenForms))
            {
                if (open is PopupHelpWindow)
                {
                    ((PopupHelpWindow)open).CloseWindow();
                }
            }
            // Disposal starts only once no popup remains, so a popup that is still closing is not
            // disposed underneath it.
            Pump(() => Open<PopupHelpWindow>() == null);
            foreach (Form open in new ArrayList(Application.OpenForms))
            {
                open.Dispose();
            }
            _help.Dispose();
        }

        private static TextBox Field(Control parent, int top)
        {
            TextBox box = new TextBox { Bounds = new Rectangle(10, top, 200, 22) };
            parent.Controls.Add(box);
            return box;
        }

        /// <summary>
        /// Returns the condition's final value so callers can assert on it. A condition that never
        /// holds gives false after five seconds instead of hanging.
        /// </summary>
        private static bool Pump(Func<bool> done)
        {
            DateTime end = DateTime.Now.AddSeconds(5);
            while (!done() && DateTime.Now < end)
            {
                // DoEvents lets queued messages, such as a posted WM_HELP, be handled on this STA
                // thread while waiting.
                Application.DoEvents();
                Thread.Sleep(10);
            }
            return done();
        }

        /// <summary>
        /// Returns the first open form of type T that the optional predicate accepts, or null when
        /// none does.
        /// </summary>
        private static T Open<T>(Predicate<T> match = null) where T : Form
        {
            foreach (Form open in Application.OpenForms)
            {
                if (open is T && (match == null || match((T)open)))
                {
                    return (T)open;
                }
            }
            return null;
        }

        private static Point Centre(Control control)
        {
            // Screen coordinates of the control's middle, the point the tests place the mouse at
            // and expect popups at.
            return control.PointToScreen(new Point(control.Width / 2, control.Height / 2));
        }

        /// <summary>
        /// F1 with the mouse at a point: the window with the focus gets WM_HELP.
        /// </summary>
        private static void PressF1(Control focus, Point mouse)
        {
            // The cursor is placed before the message is posted, since the tests expect the popup
            // at, or the control under, this point.
            Cursor.Position = mouse;
            new Win32Window(focus.Handle).PostMessage(WM_HELP, 0, 0);
        }

        /// <summary>
        /// The popup shown after the given one, once its topic is in and it is put in place.
        /// </summary>
        private static PopupHelpWindow PopupAfter(PopupHelpWindow previous)
        {
            PopupHelpWindow popup = null;
            // A popup counts only when it differs from the previous one and its X is above -3000,
            // which the test takes as the sign that it has been placed.
            Assert.IsTrue(Pump(() => (popup = Open<PopupHelpWindow>()) != null && popup != previous && popup.Location.X > -3000), "no popup");
            return popup;
        }

        private static string Text(Form window)
        {
            // An HtmlHelpWindow exposes its browser directly; for a popup, the browser is expected
            // to be the first control.
            AxWebBrowser browser = window is HtmlHelpWindow ? ((HtmlHelpWindow)window).Browser : (AxWebBrowser)window.Controls[0];
            // The text is read only once the browser has a document.
            Assert.IsTrue(Pump(() => browser.Document != null));
            return ((IHTMLDocument2)browser.Document).body.innerText;
        }

        [Test]
        public void FormHelpShowsTheTopicInTheHtmlHelpViewer()
        {
            _help.ShowFormHelp();

            HtmlHelpWindow viewer = Open<HtmlHelpWindow>();
            // The viewer holds the resolved file path, not the tsPath URL.
            Assert.AreEqual(PathRegistrar.ResolveUrl(Help + "Customers.chm"), viewer.HelpFile);
            Assert.AreEqual("customer.htm", viewer.Topic);
            StringAssert.StartsWith("Customer" + Environment.NewLine + "Enter the customer's name", Text(viewer));
        }

        [Test]
        public void F1InAFieldShowsItsTopicInAPopupAtTheMouse()
        {
            _help.SetHelpPage(_name, "name.htm");
            Point mouse = Centre(_name);

            PressF1(_name, mouse);

            PopupHelpWindow popup = PopupAfter(null);
            Assert.AreEqual("The customer's name as it prints on invoices and statements.", Text(popup));
            Assert.AreEqual(mouse, popup.Location);
        }

        [Test]
        public void WinHelpShowsTheContextOfTheWindowAndPopupsOfItsControls()
        {
            // The provider is built on the group box, whose Tag 100 appears as the window's
            // context.
            WinHelpProvider winHelp = new WinHelpProvider(_ledger, "Ledger.hlp");
            winHelp.SetPopupHelpHandler(_account);

            winHelp.ShowHelp();
            WinHelpWindow window = Open<WinHelpWindow>();
            Assert.AreEqual(PathRegistrar.ResolveUrl(Help + "Ledger.hlp"), window.HelpFile);
            Assert.AreEqual("(w95sec)", window.WindowName);
            Assert.AreEqual("Context 100", window.Topic);

            // F1 goes to the account field while the mouse is at the form's centre, yet the popup
            // is expected at the field's centre, not at the mouse.
            PressF1(_account, Centre(_form));
            WinHelpWindow popup = null;
            Assert.IsTrue(Pump(() => (popup = Open<WinHelpWindow>(w => w.Popup)) != null));
            // The control's Tag 2 goes into the high 16 bits and the window's 100 into the low
            // bits: 100 + (2 << 16) = 131172.
            Assert.AreEqual("Context " + (100 + (2 << 16)), popup.Topic);
            Rectangle account = _ledger.RectangleToScreen(_account.Bounds);
            // The account bounds are relative to the group box, so they are converted through the
            // box to screen coordinates before taking the centre.
            Assert.AreEqual(new Point((account.Left + account.Right) / 2, (account.Top + account.Bottom) / 2), popup.Location);
        }

        [Test]
        public void HtmlHelpWrapperClosesTheViewers()
        {
            _help.ShowFormHelp();
            Assert.IsNotNull(Open<HtmlHelpWindow>());

            HtmlHelpWrapper.CloseAllOpenHtmlHelpFiles(_form.Handle);

            Assert.IsTrue(Pump(() => Open<HtmlHelpWindow>() == null));
        }

        [Test]
        public void APopupReadsTheControlsFileElseTheFormFilesContextSiblingElseTheFormFile()
        {
            _help.SetHelpPage(_name, "customer.htm");
            _help.SetHelpPage(_limit, "customer.htm");
            _help.SetHelpFile(_limit, Help + "Customers.chm");

            // The limit field has its own help file, so its page is read from Customers.chm.
            PressF1(_limit, Centre(_limit));
            PopupHelpWindow popup = PopupAfter(null);
            StringAssert.StartsWith("Customer" + Environment.NewLine, Text(popup));

            // The name field has no file of its own, so the form file's Context sibling is read.
            // That sibling, CustomersContext.chm, lacks customer.htm, and the popup reports this.
            PressF1(_name, Centre(_name));
            popup = PopupAfter(popup);
            StringAssert.Contains("There is no topic /customer.htm in", Text(popup));
            StringAssert.Contains("CustomersContext.chm", Text(popup));

            // A copy under a unique name has no Context sibling beside it, so the popup reads the
            // form file itself.
            string solo = Path.Combine(Path.GetTempPath(), "Solo-" + Guid.NewGuid().ToString("N") + ".chm");
            File.Copy(PathRegistrar.ResolveUrl(Help + "Customers.chm"), solo);
            try
            {
                _help.FormHelpFile = solo;
                PressF1(_name, Centre(_name));
                popup = PopupAfter(popup);
                StringAssert.StartsWith("Customer" + Environment.NewLine, Text(popup));
            }
            finally
            {
                File.Delete(solo);
            }
        }

        [Test]
        public void F1OnTheFormShowsTheTopicOfTheDeepestControlUnderTheMouse()
        {
            _help.SetHelpPage(_ledger, "terms.htm");
            _help.SetHelpPage(_account, "limit.htm");

            // F1 goes to the form, and the mouse position selects the deepest control there, the
            // account field inside the group box.
            PressF1(_form, Centre(_account));
            PopupHelpWindow popup = PopupAfter(null);
            Assert.AreEqual("The most the customer may owe.", Text(popup));

            // Point (20, 70) in the group box lies below the account field, which spans y 20 to
            // 42, so the group box's own page is shown.
            PressF1(_form, _ledger.PointToScreen(new Point(20, 70)));
            popup = PopupAfter(popup);
            StringAssert.StartsWith("The payment terms:", Text(popup));
        }

        [Test]
        public void APopupTakesItsTextsWidthUpTo300AndStaysOnTheScreen()
        {
            string context = Help + "CustomersContext.chm";
            _help.ShowWhatsThisHelp(100, 100, context, "limit.htm");
            PopupHelpWindow shortText = PopupAfter(null);
            // A short topic stays narrower than 305 pixels. A long one is capped at exactly 305
            // and grows taller instead.
            Assert.Less(shortText.Width, 305);

            _help.ShowWhatsThisHelp(100, 100, context, "terms.htm");
            PopupHelpWindow longText = PopupAfter(shortText);
            Assert.AreEqual(305, longText.Width);
            Assert.Greater(longText.Height, shortText.Height);

            Rectangle screen = Screen.PrimaryScreen.WorkingArea;
            // Even when asked for a point 5 pixels inside the bottom-right corner, the popup must
            // fit wholly within the working area.
            _help.ShowWhatsThisHelp(screen.Right - 5, screen.Bottom - 5, context, "terms.htm");
            PopupHelpWindow corner = PopupAfter(longText);
            Assert.IsTrue(screen.Contains(corner.Bounds), corner.Bounds + " lies outside " + screen);
        }

        [Test]
        public void APopupClosesOnAKeyButNotOnF1()
        {
            _help.ShowWhatsThisHelp(100, 100, Help + "CustomersContext.chm", "limit.htm");
            PopupHelpWindow popup = PopupAfter(null);

            // F1 reaching the popup leaves it open, while Escape closes it.
            PressKey(popup, Keys.F1);
            Assert.IsFalse(Pump(() => popup.IsDisposed));

            PressKey(popup, Keys.Escape);
            Assert.IsTrue(Pump(() => popup.IsDisposed));
        }

        /// <summary>
        /// A key-down message in the program's queue, as the X keyboard driver of Mono's Windows
        /// Forms puts it there.
        /// </summary>
        private static void PressKey(Control focus, Keys key)
        {
            // Reflection finds XplatUI's non-public static PostMessage, which takes a handle, a
            // Msg value and two pointer parameters.
            Type xplatUI = typeof(Control).Assembly.GetType("System.Windows.Forms.XplatUI");
            Type msg = typeof(Control).Assembly.GetType("System.Windows.Forms.Msg");
            MethodInfo post = xplatUI.GetMethod("PostMessage", BindingFlags.Static | BindingFlags.NonPublic, null, new Type[] { typeof(IntPtr), msg, typeof(IntPtr), typeof(IntPtr) }, null);
            // WM_KEYDOWN is converted to the Msg enum, and the key code goes in wParam, as in a
            // key-down message.
            post.Invoke(null, new object[] { focus.Handle, Enum.ToObject(msg, WM_KEYDOWN), (IntPtr)(int)key, IntPtr.Zero });
        }
    }
}
