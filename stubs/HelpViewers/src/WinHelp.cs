// Stand-in for WinHelp: user32's WinHelp function and the winhlp32 viewer. The .hlp file itself is
// not read: a topic window (HELP_CONTEXT, HELP_KEY) or a popup (HELP_CONTEXTPOPUP) shows the help
// file, the secondary window named after ">" in the file name, and the context number or keyword
// asked for. HELP_SETPOPUP_POS sets where the next popup opens (x in the low word, y in the high
// word; else it opens at the mouse); HELP_QUIT closes the windows.
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;

namespace HelpViewers
{
    public static class WinHelpExports
    {
        public const uint HELP_CONTEXT = 0x0001;
        public const uint HELP_QUIT = 0x0002;
        public const uint HELP_CONTEXTPOPUP = 0x0008;
        public const uint HELP_SETPOPUP_POS = 0x000d;
        public const uint HELP_KEY = 0x0101;

        private static Point? _popupPosition;

        public static bool WinHelp(IntPtr hWndMain, string lpszHelp, uint uCommand, uint dwData)
        {
            switch (uCommand)
            {
                case HELP_CONTEXT:
                    return Show(lpszHelp, "Context " + dwData);
                case HELP_CONTEXTPOPUP:
                    if (string.IsNullOrEmpty(lpszHelp))
                    {
                        return false;
                    }
                    Point at = _popupPosition ?? Control.MousePosition;
                    _popupPosition = null;
                    new WinHelpWindow(lpszHelp, "Context " + dwData, at).Show();
                    return true;
                case HELP_SETPOPUP_POS:
                    _popupPosition = new Point((int)(dwData & 0xffff), (int)(dwData >> 16));
                    return true;
                case HELP_QUIT:
                    foreach (Form form in new ArrayList(Application.OpenForms))
                    {
                        if (form is WinHelpWindow)
                        {
                            form.Close();
                        }
                    }
                    return true;
            }
            return false;
        }

        public static bool WinHelp(IntPtr hWndMain, string lpszHelp, uint uCommand, string dwData)
        {
            return uCommand == HELP_KEY && Show(lpszHelp, "Keyword " + dwData);
        }

        private static bool Show(string helpFile, string topic)
        {
            if (string.IsNullOrEmpty(helpFile))
            {
                return false;
            }
            WinHelpWindow window = null;
            foreach (Form form in Application.OpenForms)
            {
                if (form is WinHelpWindow && !((WinHelpWindow)form).Popup && string.Equals(((WinHelpWindow)form).FileSpec, helpFile, StringComparison.OrdinalIgnoreCase))
                {
                    window = (WinHelpWindow)form;
                }
            }
            if (window == null)
            {
                window = new WinHelpWindow(helpFile, topic, null);
            }
            window.ShowTopic(topic);
            window.Show();
            window.Activate();
            return true;
        }
    }

    /// <summary>
    /// A WinHelp topic window, or with a position a popup that closes when clicked or left.
    /// </summary>
    public class WinHelpWindow : Form
    {
        private readonly Label _text = new Label();

        public WinHelpWindow(string fileSpec, string topic, Point? popupAt)
        {
            FileSpec = fileSpec;
            int window = fileSpec.IndexOf('>');
            HelpFile = window < 0 ? fileSpec : fileSpec.Substring(0, window);
            WindowName = window < 0 ? null : fileSpec.Substring(window + 1);
            Popup = popupAt.HasValue;
            _text.Dock = DockStyle.Fill;
            _text.Padding = new Padding(8);
            Controls.Add(_text);
            if (Popup)
            {
                FormBorderStyle = FormBorderStyle.None;
                ShowInTaskbar = false;
                StartPosition = FormStartPosition.Manual;
                BackColor = SystemColors.Info;
                _text.AutoSize = true;
                AutoSize = true;
                AutoSizeMode = AutoSizeMode.GrowAndShrink;
                Location = popupAt.Value;
                _text.Click += delegate { Close(); };
                Deactivate += delegate { Close(); };
            }
            else
            {
                BackColor = SystemColors.Window;
                ClientSize = new Size(420, 160);
            }
            ShowTopic(topic);
        }

        /// <summary>
        /// The help file as asked for, with its window name.
        /// </summary>
        public string FileSpec { get; private set; }

        public string HelpFile { get; private set; }

        public string WindowName { get; private set; }

        public string Topic { get; private set; }

        public bool Popup { get; private set; }

        internal void ShowTopic(string topic)
        {
            Topic = topic;
            Text = HelpFile + (WindowName != null ? " (" + WindowName + ")" : string.Empty) + " - Windows Help";
            _text.Text = topic + Environment.NewLine + System.IO.Path.GetFileName(HelpFile.Replace('\\', '/'));
        }
    }
}
