// Stand-in for AxSHDocVw.AxWebBrowser, the Windows Forms wrapper of the Internet Explorer browser
// ActiveX control: Mono hosts no ActiveX, and its own WebBrowser needs a Gecko library that is not
// to be had. This is a plain Control that loads a page (an ms-its: / mk:@MSITStore: topic of a
// compiled help file, a file: URL or a path), keeps it as an mshtml document of text blocks
// (Document), paints that text, and raises DocumentComplete after Navigate2 returns, as the
// browser does. It runs no script and shows no images or styles.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using mshtml;

namespace AxSHDocVw
{
    public delegate void DWebBrowserEvents2_DocumentCompleteEventHandler(object sender, DWebBrowserEvents2_DocumentCompleteEvent e);

    public class DWebBrowserEvents2_DocumentCompleteEvent
    {
        public object pDisp;
        public object uRL;

        public DWebBrowserEvents2_DocumentCompleteEvent(object pDisp, object uRL)
        {
            this.pDisp = pDisp;
            this.uRL = uRL;
        }
    }

    public class AxWebBrowser : Control, ISupportInitialize
    {
        private HTMLDocumentClass _document;

        public event DWebBrowserEvents2_DocumentCompleteEventHandler DocumentComplete;

        public AxWebBrowser()
        {
            BackColor = SystemColors.Window;
            SetStyle(ControlStyles.ResizeRedraw | ControlStyles.OptimizedDoubleBuffer | ControlStyles.AllPaintingInWmPaint | ControlStyles.UserPaint, true);
        }

        /// <summary>
        /// The ActiveX control's saved state from the form's resources: kept, not read.
        /// </summary>
        [Browsable(false)]
        public AxHost.State OcxState { get; set; }

        // The form hosting the control (an ActiveX host's container); kept only.
        public ContainerControl ContainingControl { get; set; }

        public void BeginInit() {}

        public void EndInit() {}

        private string _url;

        /// <summary>
        /// The loaded page, an mshtml.IHTMLDocument2; null before the first navigation.
        /// </summary>
        [Browsable(false)]
        public virtual object Document
        {
            get { return _document; }
        }

        /// <summary>
        /// Loads the page at URL, as Navigate2 does.
        /// </summary>
        public virtual void Navigate(string URL, ref object flags, ref object targetFrameName, ref object postData, ref object headers)
        {
            object url = URL;
            Navigate2(ref url, ref flags, ref targetFrameName, ref postData, ref headers);
        }

        /// <summary>
        /// Loads the page at URL (the other arguments are not read). A page that cannot be loaded
        /// shows as the browser's error page.
        /// </summary>
        public virtual void Navigate2(ref object URL, ref object flags, ref object targetFrameName, ref object postData, ref object headers)
        {
            string url = Convert.ToString(URL);
            _url = url;
            _document = new HTMLDocumentClass(this, PageLoader.Load(url));
            Invalidate();
            if (IsHandleCreated)
            {
                BeginInvoke(new MethodInvoker(delegate { OnDocumentComplete(url); }));
            }
            else
            {
                OnDocumentComplete(url);
            }
        }

        /// <summary>
        /// Loads the current page again and repaints it (IE raises no DocumentComplete for it).
        /// </summary>
        public virtual void CtlRefresh()
        {
            if (_document != null)
            {
                _document = new HTMLDocumentClass(this, PageLoader.Load(_url));
                Invalidate();
            }
        }

        public virtual void Refresh2(ref object level)
        {
            CtlRefresh();
        }

        private void OnDocumentComplete(string url)
        {
            if (DocumentComplete != null)
            {
                DocumentComplete(this, new DWebBrowserEvents2_DocumentCompleteEvent(this, url));
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (_document != null)
            {
                ((HTMLBodyClass)_document.body).Layout(e.Graphics, ForeColor);
            }
        }
    }
}
