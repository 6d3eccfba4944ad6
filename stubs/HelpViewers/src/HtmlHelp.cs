// Stand-in for HTML Help: hhctrl.ocx's HtmlHelp function and its viewer window, and the HTML Help
// path of Windows Forms' Help.ShowHelp, which Mono's Windows Forms leaves empty. HH_DISPLAY_TOPIC
// opens one viewer window per help file (or takes the one open for it) and shows the topic asked
// for in it through the browser stand-in (ms-its:FILE::/TOPIC); HH_CLOSE_ALL closes the viewers;
// HH_INITIALIZE hands out a cookie that HH_UNINITIALIZE takes back.
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using AxSHDocVw;

namespace HelpViewers
{
    /// <summary>
    /// Windows Forms' Help.ShowHelp for compiled help files: a topic (HelpNavigator.Topic and its
    /// parameter) is shown with HH_DISPLAY_TOPIC.
    /// </summary>
    public static class Help
    {
        public static void ShowHelp(Control parent, string url, HelpNavigator command, object parameter)
        {
            HtmlHelpExports.HtmlHelp(parent != null ? parent.Handle : IntPtr.Zero, url, HtmlHelpExports.HH_DISPLAY_TOPIC, command == HelpNavigator.Topic ? parameter : null);
        }
    }

    public static class HtmlHelpExports
    {
        public const int HH_DISPLAY_TOPIC = 0x00;
        public const int HH_CLOSE_ALL = 0x12;
        public const int HH_INITIALIZE = 0x1C;
        public const int HH_UNINITIALIZE = 0x1D;

        private static long _lastCookie;

        /// <summary>
        /// Returns the viewer window's handle for HH_DISPLAY_TOPIC, else 0.
        /// </summary>
        public static int HtmlHelp(IntPtr hwndCaller, string pszFile, int uCommand, object dwData)
        {
            if (uCommand == HH_DISPLAY_TOPIC && !string.IsNullOrEmpty(pszFile))
            {
                HtmlHelpWindow viewer = null;
                foreach (Form form in Application.OpenForms)
                {
                    if (form is HtmlHelpWindow && string.Equals(((HtmlHelpWindow)form).HelpFile, pszFile, StringComparison.OrdinalIgnoreCase))
                    {
                        viewer = (HtmlHelpWindow)form;
                    }
                }
                if (viewer == null)
                {
                    viewer = new HtmlHelpWindow(pszFile);
                }
                viewer.ShowTopic(dwData as string);
                return (int)viewer.Handle;
            }
            if (uCommand == HH_CLOSE_ALL)
            {
                foreach (Form form in new System.Collections.ArrayList(Application.OpenForms))
                {
                    if (form is HtmlHelpWindow)
                    {
                        form.Close();
                    }
                }
            }
            return 0;
        }

        public static int HtmlHelp(IntPtr hwndCaller, string pszFile, int uCommand, ref long dwData)
        {
            if (uCommand == HH_INITIALIZE)
            {
                dwData = ++_lastCookie;
            }
            else if (uCommand == HH_UNINITIALIZE)
            {
                dwData = 0;
            }
            return 0;
        }
    }

    /// <summary>
    /// The HTML Help viewer: one help file, its current topic in a browser.
    /// </summary>
    public class HtmlHelpWindow : Form
    {
        private readonly AxWebBrowser _browser = new AxWebBrowser();

        public HtmlHelpWindow(string helpFile)
        {
            HelpFile = helpFile;
            ClientSize = new Size(520, 360);
            _browser.Dock = DockStyle.Fill;
            Controls.Add(_browser);
        }

        public string HelpFile { get; private set; }

        public string Topic { get; private set; }

        /// <summary>
        /// The browser showing the topic.
        /// </summary>
        public AxWebBrowser Browser
        {
            get { return _browser; }
        }

        internal void ShowTopic(string topic)
        {
            Topic = topic;
            Text = Path.GetFileName(HelpFile.Replace('\\', '/')) + (topic != null ? " - " + topic : string.Empty) + " - HTML Help";
            object url = "ms-its:" + HelpFile + "::/" + (topic ?? string.Empty).TrimStart('/');
            object none = System.Reflection.Missing.Value;
            _browser.Navigate2(ref url, ref none, ref none, ref none, ref none);
            Show();
            Activate();
        }
    }
}
