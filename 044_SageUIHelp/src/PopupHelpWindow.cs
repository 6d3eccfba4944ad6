/*
 * Shows a borderless popup that loads a help page into an embedded web browser, sizes itself to
 * the page, and closes when it loses focus or on any key other than F1. On load the form is parked
 * off screen and navigation starts. When the document completes, its body is measured, the browser
 * and form are resized with room for a drop shadow, and the form is moved inside the screen's
 * working area. The _loaded flag set at that point gates CloseWindow, which acts only once per
 * load: it detaches the keyboard hook and posts WM_CLOSE.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Resources;
using System.Reflection;

using mshtml;

using AxSHDocVw;

using Sage.Configuration;

using Sage.UI.WindowsAPI;

namespace Sage.UI.Help
{
    [System.Runtime.InteropServices.ComVisible(false)]
    public class PopupHelpWindow : System.Windows.Forms.Form
    {
        private const int AUTO_CLOSE_INTERVAL         =  10000;
        /// <summary>
        /// The form is DROP_SHADOW_SIZE pixels wider and taller than the browser, and the paint
        /// handler draws the shadow in that strip, starting DROP_SHADOW_OFFSET pixels in from the
        /// top or left and centred DROP_SHADOW_DRAWING_OFFSET pixels from the edge.
        /// </summary>
        private const int DROP_SHADOW_SIZE            =      5;
        private const int DROP_SHADOW_OFFSET          =      8;
        private const int DROP_SHADOW_DRAWING_OFFSET  =      3;
        /// <summary>
        /// Alpha on the 0 to 255 scale, so the shadow is drawn almost fully transparent.
        /// </summary>
        private const int DROP_SHADOW_ALPHA_LEVEL     =      8;
        private const int FINAL_SIZE_ADJUSTMENT       =      2;
        private const int SIZE_ADJUSTMENTS_COMPLETE   =      3;
        private const int OFF_SCREEN_COORDINATE       =  -3000;
        /// <summary>
        /// Pixel width above which the page is rewrapped instead of the popup growing wider.
        /// </summary>
        private const int MAX_WINDOW_WIDTH            =    300;

        /// <summary>
        /// Requested top-left corner; OptimalWindowPosition shifts this field in place so the
        /// window stays within the working area.
        /// </summary>
        private Point _position = new Point();
        private string _helpFile    = null;
        private string _helpPage    = null;
        /// <summary>
        /// Set only after the document is measured and placed; CloseWindow does nothing while this
        /// is false, so close requests made before then are ignored.
        /// </summary>
        private bool   _loaded      = false;

        AxSHDocVw.AxWebBrowser _browser;

        private WindowsHooks _hooks = new WindowsHooks();

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

        public PopupHelpWindow(Point position, string helpFile, string helpPage) : base()
        {
            InitializeComponent();

            // Starting the browser only 10 pixels wide means the body scrollWidth read in
            // OnDocumentComplete reflects the content rather than the 280-pixel designer width.
            _browser.Size = new Size(10, _browser.Size.Height);
            _position     = position;
            _helpFile     = helpFile;
            _helpPage     = helpPage;

            _hooks.KeyboardInvoked += new KeyboardHookEventHandler(OnKeyboardEvent);
        }
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            if ( disposing )
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }

            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent() {
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(PopupHelpWindow));
            this._browser = new AxSHDocVw.AxWebBrowser();
            ((System.ComponentModel.ISupportInitialize)(this._browser)).BeginInit();
            this.SuspendLayout();
            // 
            // _browser
            // 
            this._browser.Enabled = true;
            this._browser.Location = new System.Drawing.Point(0, 0);
            this._browser.OcxState = ((System.Windows.Forms.AxHost.State)(resources.GetObject("_browser.OcxState")));
            this._browser.Size = new System.Drawing.Size(280, 248);
            this._browser.TabIndex = 0;
            // 
            // PopupHelpWindow
            // 
            this.AutoScale = false;
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.BackColor = System.Drawing.Color.DimGray;
            this.ClientSize = new System.Drawing.Size(448, 152);
            this.ControlBox = false;
            this.Controls.Add(this._browser);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.Name = "PopupHelpWindow";
            this.ShowInTaskbar = false;
            this.Text = "PopupHelpWindow";
            this.TransparencyKey = System.Drawing.Color.DimGray;
            this.Load += new System.EventHandler(this.PopupHelpWindow_Load);
            this.Paint += new System.Windows.Forms.PaintEventHandler(this.PopupHelpWindow_Paint);
            this.Deactivate += new System.EventHandler(this.PopupHelpWindow_Deactivate);
            ((System.ComponentModel.ISupportInitialize)(this._browser)).EndInit();
            this.ResumeLayout(false);
        }
        #endregion

        private void PopupHelpWindow_Deactivate(object sender, System.EventArgs e)
        {
            // Close window if it loses focus.
            CloseWindow();
        }

        private void PopupHelpWindow_Load(object sender, System.EventArgs e)
        {
            // BLAG:  In Windows XP, the window remains visible when the window
            // is positioned off-visible area.
            Location = new Point(OFF_SCREEN_COORDINATE, OFF_SCREEN_COORDINATE);
            // The handler is attached before navigation starts, and it does all the sizing and
            // placement.
            _browser.DocumentComplete += new DWebBrowserEvents2_DocumentCompleteEventHandler(OnDocumentComplete);

            DisplayHelpTopic(BuildHelpTopicURL());

        }

        private string BuildHelpTopicURL()
        {
            string resolvedHelpPage = Paths.ResolveUrl(_helpPage);
            
            if (_helpFile != null)
            {
                // For example, helpFile "a.chm" gives "ms-its:a.chm::/" followed by the resolved
                // page, which addresses a topic inside a compiled help file; with no help file,
                // the resolved page is used as is.
                resolvedHelpPage = String.Format("ms-its:{0}::/{1}", _helpFile, Paths.ResolveUrl(_helpPage));
            }
            
            return resolvedHelpPage;
        }

        private void DisplayHelpTopic(string URL)
        {
            // Missing.Value fills the optional by-ref arguments of Navigate2 (flags, target frame,
            // post data, headers).
            object nullObject = System.Reflection.Missing.Value;
            object urlObject = URL;
            _browser.Navigate2(ref urlObject, ref nullObject, 
                ref nullObject, ref nullObject, ref nullObject);
        }

        private void PopupHelpWindow_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
        {
            Color dropShadowColor = Color.FromArgb(DROP_SHADOW_ALPHA_LEVEL, Color.DarkGray);

            Pen dropShadowPen = new Pen(dropShadowColor, DROP_SHADOW_SIZE);

            // Draw horizontal drop shadow.
            e.Graphics.DrawLine(dropShadowPen, new Point(DROP_SHADOW_OFFSET, Size.Height - DROP_SHADOW_DRAWING_OFFSET), 
                                new Point(Size.Width, Size.Height - DROP_SHADOW_DRAWING_OFFSET));

            // Draw vertical drop shadow.
            e.Graphics.DrawLine(dropShadowPen, new Point(Size.Width - DROP_SHADOW_DRAWING_OFFSET, DROP_SHADOW_OFFSET), 
                                new Point(Size.Width - DROP_SHADOW_DRAWING_OFFSET, Size.Height));

            dropShadowPen.Dispose();
        }

        private void OnDocumentComplete(object sender, AxSHDocVw.DWebBrowserEvents2_DocumentCompleteEvent args)
        {
            IHTMLDocument2 doc = (IHTMLDocument2)_browser.Document;

            if (doc != null)
            {
                // Remove scrolling on window object.
                doc.body.setAttribute("SCROLL", "no", 0);

                // Turn off wordwrap in window object.
                doc.body.setAttribute("NOWRAP", true, 0);

                // Adjust the browser size to the body width.
                IHTMLElement2 body = (IHTMLElement2)doc.body;
                // With NOWRAP on, this is the page's unwrapped width.
                int browserWidth = body.scrollWidth;

                // For example, content 450 pixels wide exceeds 300, so wrapping is restored and
                // the width is capped.
                if (browserWidth > MAX_WINDOW_WIDTH)
                {
                    // Reset wordwrap in window object.
                    doc.body.setAttribute("NOWRAP", false, 0);

                    // Set browser width to max and let scrolling height
                    // determine window height.
                    browserWidth = MAX_WINDOW_WIDTH;
                    // Narrowing the browser to 300 makes the text reflow, so the height is read
                    // again below after the rewrap.
                    _browser.Size = new Size(browserWidth, body.scrollHeight);
                }

                // Size the form to include a drop shadow.
                int browserHeight = body.scrollHeight;
                // For example, a 300 by 120 body gives a 305 by 125 form; the extra 5 pixels are
                // the DimGray transparency-key area where the shadow is painted.
                Size = new Size(browserWidth + DROP_SHADOW_SIZE, browserHeight + DROP_SHADOW_SIZE);

                // Size the control to center.
                _browser.Size = new Size(browserWidth, browserHeight);

                // Move the window to the final desired position.
                Location = OptimalWindowPosition;

                // Forces a repaint so the shadow is drawn at the new form size.
                Invalidate();

                _loaded = true;
            }
        }

        private Point OptimalWindowPosition
        {
            get
            {
                // The working area excludes the taskbar and docked toolbars.
                Rectangle screenWorkingArea = System.Windows.Forms.Screen.GetWorkingArea(this);

                // Update window X coordinant if it intrudes on the right side of the screen.
                int deltaX;
                // For example, with a right edge of 1280, X of 1100 and width 305, deltaX is 125,
                // so X becomes 975.
                if ((_position.X + Size.Width) > screenWorkingArea.Right)
                {
                    deltaX = (_position.X + Size.Width) - screenWorkingArea.Right;

                    int position = _position.X - deltaX;

                    // If the shift would reach zero or below, the coordinate is pinned to 0, and a
                    // window wider than the working area still overflows on the right.
                    if (position > 0)
                    {
                        _position.X -= deltaX;
                    }
                    else
                    {
                        _position.X = 0;
                    }
                }

                // Update window Y coordinant if it intrudes on the bottom side of the screen.
                int deltaY;
                if ((_position.Y + Size.Height) > screenWorkingArea.Bottom)
                {
                    deltaY = (_position.Y + Size.Height) - screenWorkingArea.Bottom;

                    int position = _position.Y - deltaY;

                    if (position > 0)
                    {
                        _position.Y -= deltaY;
                    }
                    else
                    {
                        _position.Y = 0;
                    }
                }

                // Because the field itself is updated, later reads start from the adjusted point.
                return _position;
            }
        }

        private void OnKeyboardEvent(object sender, KeyboardHookEventArgs arguments)
        {
            // F1 is excluded, so the key press that opened help does not close it; any other key
            // does.
            if (arguments.VirtualKey != Keys.F1)
            {
                CloseWindow();
            }
        }

        public void CloseWindow()
        {
            // The lock and the flag reset make concurrent or repeated calls from the deactivate
            // and keyboard handlers close the window only once.
            lock (this)
            {
                if (_loaded)
                {
                    _loaded = false;

                    // Disconnect keyboard hook.
                    _hooks.KeyboardInvoked -= new KeyboardHookEventHandler(OnKeyboardEvent);
                    // The new delegate is removed because delegates compare equal by target and
                    // method.
                    _hooks.Dispose();

                    // Close window.
                    Win32Window helpWindow = new Win32Window(Handle);
                    // WM_CLOSE is posted rather than sent, so the form closes after the current
                    // handler returns instead of being torn down inside it.
                    helpWindow.PostMessage(Win32Const.WM_CLOSE, 0, 0);
                }
            }
        }
    }
}
