// Stand-in for Syncfusion.Windows.Forms.Tools.TabPageAdv (Syncfusion.Tools), as 008_HMDARAW uses
// it: a TabPage whose tab can be disabled (TabEnabled) and drawn in its own font (TabFont) and
// image by TabControlAdv.
using System.Drawing;
using System.Windows.Forms;

namespace Syncfusion.Windows.Forms.Tools
{
    public class TabPageAdv : TabPage
    {
        private bool _tabEnabled = true;
        private Font _tabFont;
        private Image _image;
        private Size _imageSize = new Size(16, 16);

        public bool TabEnabled
        {
            get { return _tabEnabled; }
            set { _tabEnabled = value; InvalidateTab(); }
        }

        public Font TabFont
        {
            get { return _tabFont ?? Font; }
            set { _tabFont = value; InvalidateTab(); }
        }

        public Image Image
        {
            get { return _image; }
            set { _image = value; InvalidateTab(); }
        }

        public Size ImageSize
        {
            get { return _imageSize; }
            set { _imageSize = value; InvalidateTab(); }
        }

        // Visual themes are not drawn by this stand-in; the value is only kept.
        public bool ThemesEnabled { get; set; }

        private void InvalidateTab()
        {
            if (Parent is TabControl tabs)
            {
                int index = tabs.TabPages.IndexOf(this);
                if (index >= 0 && tabs.IsHandleCreated)
                    tabs.Invalidate(tabs.GetTabRect(index));
            }
        }
    }
}
