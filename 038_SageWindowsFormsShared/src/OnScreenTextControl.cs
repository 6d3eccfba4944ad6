/*
 * A WinForms user control that shows either read-only text in a rich text box or a page in a
 * hosted web browser ActiveX control, framed by optional title, left tip image and right picture
 * panels. The browser is built at runtime in the constructor and shares one host panel with the
 * rich text box. The BrowserMode property decides which of the two is visible and clears the
 * stored content of the other mode. Text arrives through StaticTextSource, TextSourceColection or
 * SetRtfText and goes straight into the rich text box. HTML arrives through SetHtmlFileSource and
 * is navigated only while BrowserMode is already true, so the mode must be set first.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.Windows.Forms;
using Sage.UI.CommonControls;
using System.Collections.Specialized;
using Sage.Business.CRE;
using System.Runtime.InteropServices;

namespace Sage.Windows.Forms.Shared
{
    /// <summary>
    /// Summary description for OnScreenTextControl.
    /// </summary>
    public class OnScreenTextControl : System.Windows.Forms.UserControl
    {
        #region Private Variables
        /// <summary>
        /// Appended after every entry of the string collection, including the last, so n entries
        /// always give n line breaks.
        /// </summary>
        private const string NEWLINE = "\r\n";
        /// <summary>
        /// Groups this control's designer-visible properties under one heading in the property
        /// grid.
        /// </summary>
        private const string ONSCREENTEXT_CATEGORY = "On Screen Text Settings";

        private Sage.UI.CommonControls.RichTextBoxWithPrint rtcOnScreenText;
        private System.Windows.Forms.Panel pnlBrowserHost;
        private System.Windows.Forms.Panel pnlLeftImage;
        private System.Windows.Forms.Panel pnlRightImage;
        private System.Windows.Forms.Panel pnlTitle;
        private System.Windows.Forms.PictureBox pctRightImage;
        private System.Windows.Forms.Panel pnlRichTextCtrlHost;
        private DataEntryTipControl detInformationalImage;
        private System.Windows.Forms.Label lblInfoTipTitle;
        private System.Windows.Forms.Panel pnlBufferTop;
        private System.Windows.Forms.Panel pnlBufferLeft;
        /// <summary>
        /// Created in CreateBrowserControl rather than InitializeComponent. It is docked into
        /// pnlRichTextCtrlHost next to rtcOnScreenText, and only one of the two is meant to be
        /// visible at a time.
        /// </summary>
        private AxSHDocVw.AxWebBrowser browserCtrl;
        /// <summary>
        /// Wraps browserCtrl and carries the border and scroll bar settings applied to the hosted
        /// browser.
        /// </summary>
        private BrowserHostUIHandler browserHostUIHandler;

        /// <summary>
        /// Private stores the Static Text source
        /// </summary>
        private string _sStaticTextSource = null;
        /// <summary>
        /// Private stores the Html Text source
        /// </summary>
        private string _sHtmlSource = null;

        /// <summary>
        /// Starts false. The visibility of the two views is only brought in line with this flag
        /// when the BrowserMode setter runs ToggleOnScreenControlSpecificProperties.
        /// </summary>
        private bool _bBrowserMode = false;
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;
        /// <summary>
        /// Kept so the getter can hand back the same collection. It is reset to null when the
        /// control switches to browser mode.
        /// </summary>
        private StringCollection _scTextCollection = null;
        #endregion

        #region Constructors
        public OnScreenTextControl()
        {
            // This call is required by the Windows.Forms Designer.
            InitializeComponent();

            // The browser is created only outside design mode.
            if (!this.DesignMode)
            {
                CreateBrowserControl();
            }

        }
        #endregion

        #region Public Properties
        /// <summary>
        /// Static Text source for the On Screen Text Contrl
        /// </summary>
        [
        Localizable(true),
        Category(ONSCREENTEXT_CATEGORY),
        Description("Provide the text to be displayed in the Control"),
        RefreshProperties(RefreshProperties.All)
        ]
        public string StaticTextSource
        {
            get
            {
                return _sStaticTextSource;
            }
            set
            {
                _sStaticTextSource = value;
                // The text is rendered as soon as it is assigned. Assigning null leaves the
                // previous text in the box, because PopulateOnScreenTextControl ignores null.
                PopulateOnScreenTextControl();
            }
        }
        /// <summary>
        /// Right Image width
        /// </summary>
        [
        Localizable(true),
        Category(ONSCREENTEXT_CATEGORY),
        Description("If you have ShowRightImage property set to true, use this property to adjust thewidth of the image if default width is not appropriate"),
        RefreshProperties(RefreshProperties.All)
        ]
        public int RightImageWidth
        {
            get
            {
                return this.pnlRightImage.Width;
            }
            set
            {
                this.pnlRightImage.Width = value;
            }
        }

        [
        Localizable(true),
        Category(ONSCREENTEXT_CATEGORY),
        Description("Select true to show right image and false to hide"),
        RefreshProperties(RefreshProperties.All)
        ]
        public Boolean ShowRightImage
        {
            get
            {
                return this.pnlRightImage.Visible;
            }
            set
            {
                this.pnlRightImage.Visible = value;
            }
        }

        [
        Localizable(true),
        Category(ONSCREENTEXT_CATEGORY),
        Description("Select true to show left image and false to hide"),
        RefreshProperties(RefreshProperties.All)
        ]
        public Boolean ShowLeftImage
        {
            get
            {
                return this.pnlLeftImage.Visible;
            }
            set
            {
                // The left spacer panel is shown and hidden together with the left image, so no
                // empty gap remains when the image is off.
                this.pnlLeftImage.Visible = this.pnlBufferLeft.Visible = value;
            }
        }

        [
        Localizable(true),
        Category(ONSCREENTEXT_CATEGORY),
        Description("Select true to show Title and false to hide"),
        RefreshProperties(RefreshProperties.All)
        ]
        public Boolean ShowTitle
        {
            get
            {
                return this.pnlTitle.Visible;
            }
            set
            {
                // The top spacer panel follows the title in the same way.
                this.pnlTitle.Visible = this.pnlBufferTop.Visible = value;
            }
        }

        /// <summary>
        /// Show the control in Rich Text Edit control browser.
        /// </summary>
        [
        Localizable(true),
        Category(ONSCREENTEXT_CATEGORY),
        Description("Select true to show the control in browser mode and false to  set the control in Rich text edit control mode"),
        RefreshProperties(RefreshProperties.All)
        ]
        public Boolean BrowserMode
        {
            get
            {
                return _bBrowserMode;
            }
            set
            {
                // The flag must be stored before the toggle call, because
                // ToggleOnScreenControlSpecificProperties reads BrowserMode to pick the branch.
                _bBrowserMode = value;

                //When user switch between Browser mode and Rich Text Edit mode
                //Toggle all mode specific properties.
                this.ToggleOnScreenControlSpecificProperties();
                // Set HTMLSource to null so browser will take care of the default page.
                if (value == false)
                {
                    _sHtmlSource = null;
                }
            }
        }

        [
        Localizable(true),
        Category(ONSCREENTEXT_CATEGORY),
        Description("Select true to show the border for the controlfalse to show display control without border"),
        RefreshProperties(RefreshProperties.All)
        ]
        public Boolean ControlHasBorder
        {
            get
            {
                // Any border style other than None counts as a border, although the setter only
                // ever produces FixedSingle or None.
                return (pnlBrowserHost.BorderStyle != BorderStyle.None);
            }
            set
            {
                pnlBrowserHost.BorderStyle = value ? BorderStyle.FixedSingle : BorderStyle.None;
            }
        }

        /// <summary>
        /// Provide the string collection text to be displayed in the Control
        /// </summary>
        [Browsable(false)]
        public StringCollection TextSourceColection
        {
            get
            {
                return _scTextCollection;
            }
            set
            {
                _scTextCollection = value;
                // The text box is rebuilt right away from the new collection. A null collection
                // leaves the current text unchanged.
                PopulateOnScreenTextUsingStringCollection();
            }
        }

        [Browsable(false)]
        public string InfoTipTitle
        {
            get
            {
                return this.lblInfoTipTitle.Text;
            }
            set
            {
                this.lblInfoTipTitle.Text = value;
            }
        }
        #endregion Public Properties
        #region Private Methods
        private void SetBrowserPage()
        {
            // Both conditions must hold. A path given while in text mode is stored, but switching
            // to browser mode does not replay it, so SetHtmlFileSource has to be called again.
            if (this.BrowserMode && _sHtmlSource != null)
            {
                // A null object reference stands for each optional Navigate2 argument: flags,
                // target frame, post data and headers.
                object o = null;
                object strUrl = _sHtmlSource;
                try
                {
                    this.browserCtrl.Enabled = true;
                    this.browserCtrl.Navigate2(ref strUrl,
                        ref o, ref o, ref o, ref o);
                    // The control is refreshed after navigation. Any COM exception from enabling,
                    // navigating or refreshing is swallowed, so the caller never sees a failed
                    // load.
                    this.browserCtrl.CtlRefresh();
                }
                catch (System.Runtime.InteropServices.COMException)
                {
                }
            }
        }

        private void ToggleOnScreenControlSpecificProperties()
        {
            // Leaving browser mode forgets the HTML path. Entering it nulls both text sources, but
            // the rich text box content itself is only hidden, not cleared.
            if (this.BrowserMode == false)
            {
                _sHtmlSource = null;
            }
            else
            {
                _scTextCollection = null;
                _sStaticTextSource = null;
            }
            this.rtcOnScreenText.Visible = !this.BrowserMode;
            this.browserCtrl.Visible = BrowserMode;
        }
        private void PopulateOnScreenTextUsingStringCollection()
        {
            if (_scTextCollection == null)
            {
                return;
            }
            // Example: the entries "A" and "B" give "A\r\nB\r\n". An empty collection gives an
            // empty string, which clears the box.
            string sText = "";
            foreach (String sName in _scTextCollection)
            {
                sText = sText + sName + NEWLINE;
            }
            // The whole joined text is passed through GlobalUtilities.ReplaceCustomTokens once,
            // replacing any earlier content.
            this.rtcOnScreenText.Text = GlobalUtilities.ReplaceCustomTokens(sText);
        }
        private void PopulateOnScreenTextControl()
        {
            // Null is ignored, while an empty string clears the text box.
            if (_sStaticTextSource != null)
            {
                this.rtcOnScreenText.Text = GlobalUtilities.ReplaceCustomTokens(_sStaticTextSource);
            }
        }

        #region Set Browser Control
        /// <summary>
        /// Set the Browser control.
        /// </summary>
        private void CreateBrowserControl()
        {

            browserCtrl = new AxSHDocVw.AxWebBrowser();
            // The UI handler is built around the browser instance before the ActiveX
            // initialization begins.
            browserHostUIHandler = new BrowserHostUIHandler(browserCtrl);
            browserHostUIHandler.ShowBorder = false;

            ((System.ComponentModel.ISupportInitialize)(this.browserCtrl)).BeginInit();
            // The browser is docked to fill the same host panel as rtcOnScreenText, so the mode
            // switch is a plain visibility swap.
            this.pnlRichTextCtrlHost.Controls.Add(this.browserCtrl);
            // ActiveX hosting requires a containing control; this user control fills that role.
            this.browserCtrl.ContainingControl = this;
            this.browserCtrl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.browserCtrl.Visible = true;
            // Hooked so the browser is resized to the host panel whenever it becomes visible.
            this.browserCtrl.VisibleChanged += new System.EventHandler(browserCtrl_VisibleChanged);
            // After creation the browser is shown and the text box hidden, regardless of
            // _bBrowserMode.
            this.rtcOnScreenText.Visible = false;
            ((System.ComponentModel.ISupportInitialize)(this.browserCtrl)).EndInit();
        }
        #endregion
        #endregion
        #region Public Methods
        /// <summary>
        /// Set the HTML file path
        /// </summary>
        /// <param name="sHTMLSource"></param>
        public void SetHtmlFileSource(String sHTMLSource)
        {
            // A null path is ignored and keeps any earlier path.
            if(sHTMLSource == null){return;}
            this._sHtmlSource = sHTMLSource;
            SetBrowserPage();
        }

        /// <summary>
        /// Set the RTF text for the control
        /// </summary>
        /// <param name="sRtfText">Provide a RTF formated text</param>
        public void SetRtfText(String sRtfText)
        {
            // Sets RTF directly, skipping token replacement and the stored text sources. A later
            // StaticTextSource or collection assignment overwrites it.
            this.rtcOnScreenText.Rtf = sRtfText;
        }

        public void SetLeftImage(DataEntryTipType eTipType)
        {
            // The tip type is set first, then its description is copied into the title label,
            // replacing any InfoTipTitle set before.
            this.detInformationalImage.SetTipType(eTipType);
            this.InfoTipTitle = this.detInformationalImage.GetTipTypeDescription();
        }

        public void SetRightImage(Image img)
        {
            this.pctRightImage.Image = img;
        }

        /// <summary>
        /// Set scroll bar.
        /// </summary>
        /// <param name="bShow">set it True show the scroll bar otherwise set it to false</param>
        public void SetBrowserScrollBar(bool bShow)
        {
            // The setting is applied only in browser mode. In text mode the call does nothing and
            // is not remembered for a later switch.
            if (this.BrowserMode)
            {
                this.browserHostUIHandler.ShowScrollBars = bShow;
            }
        }
        #endregion Public Methods

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // The child controls and the browser are disposed explicitly, since the browser
                // was created outside the designer's components container.
                this.pctRightImage.Dispose();
                this.detInformationalImage.Dispose();
                this.browserCtrl.Dispose();
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(OnScreenTextControl));
            this.pnlBrowserHost = new System.Windows.Forms.Panel();
            this.pnlRichTextCtrlHost = new System.Windows.Forms.Panel();
            this.rtcOnScreenText = new Sage.UI.CommonControls.RichTextBoxWithPrint();
            this.pnlBufferTop = new System.Windows.Forms.Panel();
            this.pnlTitle = new System.Windows.Forms.Panel();
            this.lblInfoTipTitle = new System.Windows.Forms.Label();
            this.pnlBufferLeft = new System.Windows.Forms.Panel();
            this.pnlRightImage = new System.Windows.Forms.Panel();
            this.pctRightImage = new System.Windows.Forms.PictureBox();
            this.pnlLeftImage = new System.Windows.Forms.Panel();
            this.detInformationalImage = new Sage.Windows.Forms.Shared.DataEntryTipControl();
            this.pnlBrowserHost.SuspendLayout();
            this.pnlRichTextCtrlHost.SuspendLayout();
            this.pnlTitle.SuspendLayout();
            this.pnlRightImage.SuspendLayout();
            this.pnlLeftImage.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlBrowserHost
            // 
            this.pnlBrowserHost.AccessibleDescription = resources.GetString("pnlBrowserHost.AccessibleDescription");
            this.pnlBrowserHost.AccessibleName = resources.GetString("pnlBrowserHost.AccessibleName");
            this.pnlBrowserHost.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("pnlBrowserHost.Anchor")));
            this.pnlBrowserHost.AutoScroll = ((bool)(resources.GetObject("pnlBrowserHost.AutoScroll")));
            this.pnlBrowserHost.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("pnlBrowserHost.AutoScrollMargin")));
            this.pnlBrowserHost.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("pnlBrowserHost.AutoScrollMinSize")));
            this.pnlBrowserHost.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("pnlBrowserHost.BackgroundImage")));
            this.pnlBrowserHost.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.pnlBrowserHost.Controls.Add(this.pnlRichTextCtrlHost);
            this.pnlBrowserHost.Controls.Add(this.pnlBufferTop);
            this.pnlBrowserHost.Controls.Add(this.pnlTitle);
            this.pnlBrowserHost.Controls.Add(this.pnlBufferLeft);
            this.pnlBrowserHost.Controls.Add(this.pnlRightImage);
            this.pnlBrowserHost.Controls.Add(this.pnlLeftImage);
            this.pnlBrowserHost.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("pnlBrowserHost.Dock")));
            this.pnlBrowserHost.Enabled = ((bool)(resources.GetObject("pnlBrowserHost.Enabled")));
            this.pnlBrowserHost.Font = ((System.Drawing.Font)(resources.GetObject("pnlBrowserHost.Font")));
            this.pnlBrowserHost.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("pnlBrowserHost.ImeMode")));
            this.pnlBrowserHost.Location = ((System.Drawing.Point)(resources.GetObject("pnlBrowserHost.Location")));
            this.pnlBrowserHost.Name = "pnlBrowserHost";
            this.pnlBrowserHost.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("pnlBrowserHost.RightToLeft")));
            this.pnlBrowserHost.Size = ((System.Drawing.Size)(resources.GetObject("pnlBrowserHost.Size")));
            this.pnlBrowserHost.TabIndex = ((int)(resources.GetObject("pnlBrowserHost.TabIndex")));
            this.pnlBrowserHost.Text = resources.GetString("pnlBrowserHost.Text");
            this.pnlBrowserHost.Visible = ((bool)(resources.GetObject("pnlBrowserHost.Visible")));
            // 
            // pnlRichTextCtrlHost
            // 
            this.pnlRichTextCtrlHost.AccessibleDescription = resources.GetString("pnlRichTextCtrlHost.AccessibleDescription");
            this.pnlRichTextCtrlHost.AccessibleName = resources.GetString("pnlRichTextCtrlHost.AccessibleName");
            this.pnlRichTextCtrlHost.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("pnlRichTextCtrlHost.Anchor")));
            this.pnlRichTextCtrlHost.AutoScroll = ((bool)(resources.GetObject("pnlRichTextCtrlHost.AutoScroll")));
            this.pnlRichTextCtrlHost.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("pnlRichTextCtrlHost.AutoScrollMargin")));
            this.pnlRichTextCtrlHost.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("pnlRichTextCtrlHost.AutoScrollMinSize")));
            this.pnlRichTextCtrlHost.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("pnlRichTextCtrlHost.BackgroundImage")));
            this.pnlRichTextCtrlHost.Controls.Add(this.rtcOnScreenText);
            this.pnlRichTextCtrlHost.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("pnlRichTextCtrlHost.Dock")));
            this.pnlRichTextCtrlHost.Enabled = ((bool)(resources.GetObject("pnlRichTextCtrlHost.Enabled")));
            this.pnlRichTextCtrlHost.Font = ((System.Drawing.Font)(resources.GetObject("pnlRichTextCtrlHost.Font")));
            this.pnlRichTextCtrlHost.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("pnlRichTextCtrlHost.ImeMode")));
            this.pnlRichTextCtrlHost.Location = ((System.Drawing.Point)(resources.GetObject("pnlRichTextCtrlHost.Location")));
            this.pnlRichTextCtrlHost.Name = "pnlRichTextCtrlHost";
            this.pnlRichTextCtrlHost.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("pnlRichTextCtrlHost.RightToLeft")));
            this.pnlRichTextCtrlHost.Size = ((System.Drawing.Size)(resources.GetObject("pnlRichTextCtrlHost.Size")));
            this.pnlRichTextCtrlHost.TabIndex = ((int)(resources.GetObject("pnlRichTextCtrlHost.TabIndex")));
            this.pnlRichTextCtrlHost.Text = resources.GetString("pnlRichTextCtrlHost.Text");
            this.pnlRichTextCtrlHost.Visible = ((bool)(resources.GetObject("pnlRichTextCtrlHost.Visible")));
            // 
            // rtcOnScreenText
            // 
            this.rtcOnScreenText.AccessibleDescription = resources.GetString("rtcOnScreenText.AccessibleDescription");
            this.rtcOnScreenText.AccessibleName = resources.GetString("rtcOnScreenText.AccessibleName");
            this.rtcOnScreenText.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("rtcOnScreenText.Anchor")));
            this.rtcOnScreenText.AutoSize = ((bool)(resources.GetObject("rtcOnScreenText.AutoSize")));
            this.rtcOnScreenText.BackColor = System.Drawing.SystemColors.Window;
            this.rtcOnScreenText.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("rtcOnScreenText.BackgroundImage")));
            this.rtcOnScreenText.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.rtcOnScreenText.BulletIndent = ((int)(resources.GetObject("rtcOnScreenText.BulletIndent")));
            this.rtcOnScreenText.Cursor = System.Windows.Forms.Cursors.Arrow;
            this.rtcOnScreenText.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("rtcOnScreenText.Dock")));
            this.rtcOnScreenText.Enabled = ((bool)(resources.GetObject("rtcOnScreenText.Enabled")));
            this.rtcOnScreenText.Font = ((System.Drawing.Font)(resources.GetObject("rtcOnScreenText.Font")));
            this.rtcOnScreenText.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("rtcOnScreenText.ImeMode")));
            this.rtcOnScreenText.Location = ((System.Drawing.Point)(resources.GetObject("rtcOnScreenText.Location")));
            this.rtcOnScreenText.MaxLength = ((int)(resources.GetObject("rtcOnScreenText.MaxLength")));
            this.rtcOnScreenText.Multiline = ((bool)(resources.GetObject("rtcOnScreenText.Multiline")));
            this.rtcOnScreenText.Name = "rtcOnScreenText";
            this.rtcOnScreenText.ProvideContextMenu = ((bool)(resources.GetObject("rtcOnScreenText.ProvideContextMenu")));
            this.rtcOnScreenText.ReadOnly = true;
            this.rtcOnScreenText.RightMargin = ((int)(resources.GetObject("rtcOnScreenText.RightMargin")));
            this.rtcOnScreenText.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("rtcOnScreenText.RightToLeft")));
            this.rtcOnScreenText.ScrollBars = ((System.Windows.Forms.RichTextBoxScrollBars)(resources.GetObject("rtcOnScreenText.ScrollBars")));
            this.rtcOnScreenText.Size = ((System.Drawing.Size)(resources.GetObject("rtcOnScreenText.Size")));
            this.rtcOnScreenText.TabIndex = ((int)(resources.GetObject("rtcOnScreenText.TabIndex")));
            this.rtcOnScreenText.TabStop = false;
            this.rtcOnScreenText.Text = resources.GetString("rtcOnScreenText.Text");
            this.rtcOnScreenText.Visible = ((bool)(resources.GetObject("rtcOnScreenText.Visible")));
            this.rtcOnScreenText.WordWrap = ((bool)(resources.GetObject("rtcOnScreenText.WordWrap")));
            this.rtcOnScreenText.ZoomFactor = ((float)(resources.GetObject("rtcOnScreenText.ZoomFactor")));
            // 
            // pnlBufferTop
            // 
            this.pnlBufferTop.AccessibleDescription = resources.GetString("pnlBufferTop.AccessibleDescription");
            this.pnlBufferTop.AccessibleName = resources.GetString("pnlBufferTop.AccessibleName");
            this.pnlBufferTop.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("pnlBufferTop.Anchor")));
            this.pnlBufferTop.AutoScroll = ((bool)(resources.GetObject("pnlBufferTop.AutoScroll")));
            this.pnlBufferTop.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("pnlBufferTop.AutoScrollMargin")));
            this.pnlBufferTop.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("pnlBufferTop.AutoScrollMinSize")));
            this.pnlBufferTop.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("pnlBufferTop.BackgroundImage")));
            this.pnlBufferTop.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("pnlBufferTop.Dock")));
            this.pnlBufferTop.Enabled = ((bool)(resources.GetObject("pnlBufferTop.Enabled")));
            this.pnlBufferTop.Font = ((System.Drawing.Font)(resources.GetObject("pnlBufferTop.Font")));
            this.pnlBufferTop.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("pnlBufferTop.ImeMode")));
            this.pnlBufferTop.Location = ((System.Drawing.Point)(resources.GetObject("pnlBufferTop.Location")));
            this.pnlBufferTop.Name = "pnlBufferTop";
            this.pnlBufferTop.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("pnlBufferTop.RightToLeft")));
            this.pnlBufferTop.Size = ((System.Drawing.Size)(resources.GetObject("pnlBufferTop.Size")));
            this.pnlBufferTop.TabIndex = ((int)(resources.GetObject("pnlBufferTop.TabIndex")));
            this.pnlBufferTop.Text = resources.GetString("pnlBufferTop.Text");
            this.pnlBufferTop.Visible = ((bool)(resources.GetObject("pnlBufferTop.Visible")));
            // 
            // pnlTitle
            // 
            this.pnlTitle.AccessibleDescription = resources.GetString("pnlTitle.AccessibleDescription");
            this.pnlTitle.AccessibleName = resources.GetString("pnlTitle.AccessibleName");
            this.pnlTitle.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("pnlTitle.Anchor")));
            this.pnlTitle.AutoScroll = ((bool)(resources.GetObject("pnlTitle.AutoScroll")));
            this.pnlTitle.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("pnlTitle.AutoScrollMargin")));
            this.pnlTitle.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("pnlTitle.AutoScrollMinSize")));
            this.pnlTitle.BackColor = System.Drawing.Color.Transparent;
            this.pnlTitle.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("pnlTitle.BackgroundImage")));
            this.pnlTitle.Controls.Add(this.lblInfoTipTitle);
            this.pnlTitle.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("pnlTitle.Dock")));
            this.pnlTitle.Enabled = ((bool)(resources.GetObject("pnlTitle.Enabled")));
            this.pnlTitle.Font = ((System.Drawing.Font)(resources.GetObject("pnlTitle.Font")));
            this.pnlTitle.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("pnlTitle.ImeMode")));
            this.pnlTitle.Location = ((System.Drawing.Point)(resources.GetObject("pnlTitle.Location")));
            this.pnlTitle.Name = "pnlTitle";
            this.pnlTitle.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("pnlTitle.RightToLeft")));
            this.pnlTitle.Size = ((System.Drawing.Size)(resources.GetObject("pnlTitle.Size")));
            this.pnlTitle.TabIndex = ((int)(resources.GetObject("pnlTitle.TabIndex")));
            this.pnlTitle.Text = resources.GetString("pnlTitle.Text");
            this.pnlTitle.Visible = ((bool)(resources.GetObject("pnlTitle.Visible")));
            // 
            // lblInfoTipTitle
            // 
            this.lblInfoTipTitle.AccessibleDescription = resources.GetString("lblInfoTipTitle.AccessibleDescription");
            this.lblInfoTipTitle.AccessibleName = resources.GetString("lblInfoTipTitle.AccessibleName");
            this.lblInfoTipTitle.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lblInfoTipTitle.Anchor")));
            this.lblInfoTipTitle.AutoSize = ((bool)(resources.GetObject("lblInfoTipTitle.AutoSize")));
            this.lblInfoTipTitle.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lblInfoTipTitle.Dock")));
            this.lblInfoTipTitle.Enabled = ((bool)(resources.GetObject("lblInfoTipTitle.Enabled")));
            this.lblInfoTipTitle.Font = ((System.Drawing.Font)(resources.GetObject("lblInfoTipTitle.Font")));
            this.lblInfoTipTitle.Image = ((System.Drawing.Image)(resources.GetObject("lblInfoTipTitle.Image")));
            this.lblInfoTipTitle.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblInfoTipTitle.ImageAlign")));
            this.lblInfoTipTitle.ImageIndex = ((int)(resources.GetObject("lblInfoTipTitle.ImageIndex")));
            this.lblInfoTipTitle.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lblInfoTipTitle.ImeMode")));
            this.lblInfoTipTitle.Location = ((System.Drawing.Point)(resources.GetObject("lblInfoTipTitle.Location")));
            this.lblInfoTipTitle.Name = "lblInfoTipTitle";
            this.lblInfoTipTitle.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lblInfoTipTitle.RightToLeft")));
            this.lblInfoTipTitle.Size = ((System.Drawing.Size)(resources.GetObject("lblInfoTipTitle.Size")));
            this.lblInfoTipTitle.TabIndex = ((int)(resources.GetObject("lblInfoTipTitle.TabIndex")));
            this.lblInfoTipTitle.Text = resources.GetString("lblInfoTipTitle.Text");
            this.lblInfoTipTitle.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblInfoTipTitle.TextAlign")));
            this.lblInfoTipTitle.Visible = ((bool)(resources.GetObject("lblInfoTipTitle.Visible")));
            // 
            // pnlBufferLeft
            // 
            this.pnlBufferLeft.AccessibleDescription = resources.GetString("pnlBufferLeft.AccessibleDescription");
            this.pnlBufferLeft.AccessibleName = resources.GetString("pnlBufferLeft.AccessibleName");
            this.pnlBufferLeft.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("pnlBufferLeft.Anchor")));
            this.pnlBufferLeft.AutoScroll = ((bool)(resources.GetObject("pnlBufferLeft.AutoScroll")));
            this.pnlBufferLeft.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("pnlBufferLeft.AutoScrollMargin")));
            this.pnlBufferLeft.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("pnlBufferLeft.AutoScrollMinSize")));
            this.pnlBufferLeft.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("pnlBufferLeft.BackgroundImage")));
            this.pnlBufferLeft.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("pnlBufferLeft.Dock")));
            this.pnlBufferLeft.Enabled = ((bool)(resources.GetObject("pnlBufferLeft.Enabled")));
            this.pnlBufferLeft.Font = ((System.Drawing.Font)(resources.GetObject("pnlBufferLeft.Font")));
            this.pnlBufferLeft.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("pnlBufferLeft.ImeMode")));
            this.pnlBufferLeft.Location = ((System.Drawing.Point)(resources.GetObject("pnlBufferLeft.Location")));
            this.pnlBufferLeft.Name = "pnlBufferLeft";
            this.pnlBufferLeft.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("pnlBufferLeft.RightToLeft")));
            this.pnlBufferLeft.Size = ((System.Drawing.Size)(resources.GetObject("pnlBufferLeft.Size")));
            this.pnlBufferLeft.TabIndex = ((int)(resources.GetObject("pnlBufferLeft.TabIndex")));
            this.pnlBufferLeft.Text = resources.GetString("pnlBufferLeft.Text");
            this.pnlBufferLeft.Visible = ((bool)(resources.GetObject("pnlBufferLeft.Visible")));
            // 
            // pnlRightImage
            // 
            this.pnlRightImage.AccessibleDescription = resources.GetString("pnlRightImage.AccessibleDescription");
            this.pnlRightImage.AccessibleName = resources.GetString("pnlRightImage.AccessibleName");
            this.pnlRightImage.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("pnlRightImage.Anchor")));
            this.pnlRightImage.AutoScroll = ((bool)(resources.GetObject("pnlRightImage.AutoScroll")));
            this.pnlRightImage.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("pnlRightImage.AutoScrollMargin")));
            this.pnlRightImage.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("pnlRightImage.AutoScrollMinSize")));
            this.pnlRightImage.BackColor = System.Drawing.Color.Transparent;
            this.pnlRightImage.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("pnlRightImage.BackgroundImage")));
            this.pnlRightImage.Controls.Add(this.pctRightImage);
            this.pnlRightImage.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("pnlRightImage.Dock")));
            this.pnlRightImage.Enabled = ((bool)(resources.GetObject("pnlRightImage.Enabled")));
            this.pnlRightImage.Font = ((System.Drawing.Font)(resources.GetObject("pnlRightImage.Font")));
            this.pnlRightImage.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("pnlRightImage.ImeMode")));
            this.pnlRightImage.Location = ((System.Drawing.Point)(resources.GetObject("pnlRightImage.Location")));
            this.pnlRightImage.Name = "pnlRightImage";
            this.pnlRightImage.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("pnlRightImage.RightToLeft")));
            this.pnlRightImage.Size = ((System.Drawing.Size)(resources.GetObject("pnlRightImage.Size")));
            this.pnlRightImage.TabIndex = ((int)(resources.GetObject("pnlRightImage.TabIndex")));
            this.pnlRightImage.Text = resources.GetString("pnlRightImage.Text");
            this.pnlRightImage.Visible = ((bool)(resources.GetObject("pnlRightImage.Visible")));
            // 
            // pctRightImage
            // 
            this.pctRightImage.AccessibleDescription = resources.GetString("pctRightImage.AccessibleDescription");
            this.pctRightImage.AccessibleName = resources.GetString("pctRightImage.AccessibleName");
            this.pctRightImage.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("pctRightImage.Anchor")));
            this.pctRightImage.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("pctRightImage.BackgroundImage")));
            this.pctRightImage.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("pctRightImage.Dock")));
            this.pctRightImage.Enabled = ((bool)(resources.GetObject("pctRightImage.Enabled")));
            this.pctRightImage.Font = ((System.Drawing.Font)(resources.GetObject("pctRightImage.Font")));
            this.pctRightImage.Image = ((System.Drawing.Image)(resources.GetObject("pctRightImage.Image")));
            this.pctRightImage.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("pctRightImage.ImeMode")));
            this.pctRightImage.Location = ((System.Drawing.Point)(resources.GetObject("pctRightImage.Location")));
            this.pctRightImage.Name = "pctRightImage";
            this.pctRightImage.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("pctRightImage.RightToLeft")));
            this.pctRightImage.Size = ((System.Drawing.Size)(resources.GetObject("pctRightImage.Size")));
            this.pctRightImage.SizeMode = ((System.Windows.Forms.PictureBoxSizeMode)(resources.GetObject("pctRightImage.SizeMode")));
            this.pctRightImage.TabIndex = ((int)(resources.GetObject("pctRightImage.TabIndex")));
            this.pctRightImage.TabStop = false;
            this.pctRightImage.Text = resources.GetString("pctRightImage.Text");
            this.pctRightImage.Visible = ((bool)(resources.GetObject("pctRightImage.Visible")));
            // 
            // pnlLeftImage
            // 
            this.pnlLeftImage.AccessibleDescription = resources.GetString("pnlLeftImage.AccessibleDescription");
            this.pnlLeftImage.AccessibleName = resources.GetString("pnlLeftImage.AccessibleName");
            this.pnlLeftImage.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("pnlLeftImage.Anchor")));
            this.pnlLeftImage.AutoScroll = ((bool)(resources.GetObject("pnlLeftImage.AutoScroll")));
            this.pnlLeftImage.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("pnlLeftImage.AutoScrollMargin")));
            this.pnlLeftImage.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("pnlLeftImage.AutoScrollMinSize")));
            this.pnlLeftImage.BackColor = System.Drawing.Color.Transparent;
            this.pnlLeftImage.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("pnlLeftImage.BackgroundImage")));
            this.pnlLeftImage.Controls.Add(this.detInformationalImage);
            this.pnlLeftImage.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("pnlLeftImage.Dock")));
            this.pnlLeftImage.Enabled = ((bool)(resources.GetObject("pnlLeftImage.Enabled")));
            this.pnlLeftImage.Font = ((System.Drawing.Font)(resources.GetObject("pnlLeftImage.Font")));
            this.pnlLeftImage.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("pnlLeftImage.ImeMode")));
            this.pnlLeftImage.Location = ((System.Drawing.Point)(resources.GetObject("pnlLeftImage.Location")));
            this.pnlLeftImage.Name = "pnlLeftImage";
            this.pnlLeftImage.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("pnlLeftImage.RightToLeft")));
            this.pnlLeftImage.Size = ((System.Drawing.Size)(resources.GetObject("pnlLeftImage.Size")));
            this.pnlLeftImage.TabIndex = ((int)(resources.GetObject("pnlLeftImage.TabIndex")));
            this.pnlLeftImage.Text = resources.GetString("pnlLeftImage.Text");
            this.pnlLeftImage.Visible = ((bool)(resources.GetObject("pnlLeftImage.Visible")));
            // 
            // detInformationalImage
            // 
            this.detInformationalImage.AccessibleDescription = resources.GetString("detInformationalImage.AccessibleDescription");
            this.detInformationalImage.AccessibleName = resources.GetString("detInformationalImage.AccessibleName");
            this.detInformationalImage.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("detInformationalImage.Anchor")));
            this.detInformationalImage.AutoScroll = ((bool)(resources.GetObject("detInformationalImage.AutoScroll")));
            this.detInformationalImage.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("detInformationalImage.AutoScrollMargin")));
            this.detInformationalImage.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("detInformationalImage.AutoScrollMinSize")));
            this.detInformationalImage.BackColor = System.Drawing.SystemColors.Window;
            this.detInformationalImage.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("detInformationalImage.BackgroundImage")));
            this.detInformationalImage.Cursor = System.Windows.Forms.Cursors.Hand;
            this.detInformationalImage.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("detInformationalImage.Dock")));
            this.detInformationalImage.Enabled = ((bool)(resources.GetObject("detInformationalImage.Enabled")));
            this.detInformationalImage.Font = ((System.Drawing.Font)(resources.GetObject("detInformationalImage.Font")));
            this.detInformationalImage.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("detInformationalImage.ImeMode")));
            this.detInformationalImage.Location = ((System.Drawing.Point)(resources.GetObject("detInformationalImage.Location")));
            this.detInformationalImage.Name = "detInformationalImage";
            this.detInformationalImage.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("detInformationalImage.RightToLeft")));
            this.detInformationalImage.Size = ((System.Drawing.Size)(resources.GetObject("detInformationalImage.Size")));
            this.detInformationalImage.TabIndex = ((int)(resources.GetObject("detInformationalImage.TabIndex")));
            this.detInformationalImage.TabStop = false;
            this.detInformationalImage.TipWindowFilePath = null;
            this.detInformationalImage.Visible = ((bool)(resources.GetObject("detInformationalImage.Visible")));
            // 
            // OnScreenTextControl
            // 
            this.AccessibleDescription = resources.GetString("$this.AccessibleDescription");
            this.AccessibleName = resources.GetString("$this.AccessibleName");
            this.AutoScroll = ((bool)(resources.GetObject("$this.AutoScroll")));
            this.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMargin")));
            this.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMinSize")));
            this.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("$this.BackgroundImage")));
            this.Controls.Add(this.pnlBrowserHost);
            this.Enabled = ((bool)(resources.GetObject("$this.Enabled")));
            this.Font = ((System.Drawing.Font)(resources.GetObject("$this.Font")));
            this.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("$this.ImeMode")));
            this.Location = ((System.Drawing.Point)(resources.GetObject("$this.Location")));
            this.Name = "OnScreenTextControl";
            this.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("$this.RightToLeft")));
            this.Size = ((System.Drawing.Size)(resources.GetObject("$this.Size")));
            this.pnlBrowserHost.ResumeLayout(false);
            this.pnlRichTextCtrlHost.ResumeLayout(false);
            this.pnlTitle.ResumeLayout(false);
            this.pnlRightImage.ResumeLayout(false);
            this.pnlLeftImage.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion

        #region Private Event Handlers

        private void browserCtrl_VisibleChanged(object sender, EventArgs e)
        {
            // Handles only events raised by an AxWebBrowser; any other sender returns at once.
            AxSHDocVw.AxWebBrowser _browserCtrl = sender as AxSHDocVw.AxWebBrowser;


            // If it doesn't match the dynamic cast above then return - this should not be
            //   happening, just a careful exit that will make it easy to debug.
            if ((_browserCtrl == null))
            {
                return;
            }

            //When the Browser is shown, set the browser size 
            if (_browserCtrl.Visible)
            {
                // The browser takes the host panel's current size at the moment it becomes
                // visible.
                _browserCtrl.Size = this.pnlRichTextCtrlHost.Size;
            }
        }
        #endregion 
    }
}
