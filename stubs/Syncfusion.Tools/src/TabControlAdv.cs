// Stand-in for Syncfusion.Windows.Forms.Tools.TabControlAdv (Syncfusion.Tools), as 008_HMDARAW
// uses it: a TabControl whose page change can be refused through SelectedIndexChanging, whose
// disabled pages (TabPageAdv.TabEnabled) cannot be selected, and whose tabs are drawn in each
// page's TabFont.
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Syncfusion.Windows.Forms.Tools
{
    public delegate void SelectedIndexChangingEventHandler(object sender, SelectedIndexChangingEventArgs args);

    public class SelectedIndexChangingEventArgs : CancelEventArgs
    {
        public SelectedIndexChangingEventArgs(int newSelectedIndex)
        {
            NewSelectedIndex = newSelectedIndex;
        }

        public int NewSelectedIndex { get; }
    }

    public class TabControlAdv : TabControl, ISupportInitialize
    {
        private bool _initializing;

        public TabControlAdv()
        {
            DrawMode = TabDrawMode.OwnerDrawFixed;
        }

        public event SelectedIndexChangingEventHandler SelectedIndexChanging;

        public void BeginInit()
        {
            _initializing = true;
        }

        public void EndInit()
        {
            _initializing = false;
        }

        protected override void OnSelecting(TabControlCancelEventArgs e)
        {
            base.OnSelecting(e);
            if (e.Cancel || _initializing || e.Action != TabControlAction.Selecting)
                return;
            if (e.TabPage is TabPageAdv page && !page.TabEnabled)
            {
                e.Cancel = true;
                return;
            }
            var args = new SelectedIndexChangingEventArgs(e.TabPageIndex);
            SelectedIndexChanging?.Invoke(this, args);
            e.Cancel = args.Cancel;
        }

        protected override void OnDrawItem(DrawItemEventArgs e)
        {
            if (e.Index < 0 || e.Index >= TabPages.Count)
                return;
            TabPage page = TabPages[e.Index];
            var adv = page as TabPageAdv;
            Font font = adv?.TabFont ?? page.Font;
            Color color = adv == null || adv.TabEnabled ? ForeColor : SystemColors.GrayText;
            Rectangle bounds = GetTabRect(e.Index);
            if (adv?.Image != null)
            {
                e.Graphics.DrawImage(adv.Image, bounds.X + 3, bounds.Y + (bounds.Height - adv.ImageSize.Height) / 2, adv.ImageSize.Width, adv.ImageSize.Height);
                bounds = new Rectangle(bounds.X + adv.ImageSize.Width + 3, bounds.Y, bounds.Width - adv.ImageSize.Width - 3, bounds.Height);
            }
            TextRenderer.DrawText(e.Graphics, page.Text, font, bounds, color,
                TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter | TextFormatFlags.SingleLine);
        }
    }
}
