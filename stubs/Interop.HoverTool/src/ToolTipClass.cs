// Stand-in for the HoverTool balloon tooltip COM class (Interop.HoverTool.ToolTipClass): the text
// set with SetTip is shown in a tip window (Solvinor.Presentation.HoverTip) at a screen point and,
// given a time, hidden after it. The balloon shape and icon are kept only.
using System.Windows.Forms;
using Solvinor.Presentation;

namespace Interop.HoverTool
{
    public enum BALLOON_TYPE
    {
        BALLOON_TYPE_0 = 0,
        BALLOON_TYPE_WINDOWS = 1
    }

    public enum ICON_TYPE
    {
        STANDARD = 0,
        HOME_ROOM = 1,
        PRINCIPALS_OFFICE = 2,
        ICON_TYPE_INFO = 3
    }

    public class ToolTipClass
    {
        private readonly HoverTip _tip = new HoverTip();
        private readonly Timer _hideTimer = new Timer();

        public ToolTipClass()
        {
            _hideTimer.Tick += delegate { Hide(); };
        }

        public BALLOON_TYPE BalloonType { get; set; }

        public ICON_TYPE IconType { get; set; }

        // 1 shows a close box on the tip.
        public int ShowX { get; set; }

        public string Tip => _tip.Text;

        public void SetTip(string text)
        {
            _tip.Text = text ?? "";
        }

        // Shows the tip at screen point x, y; a positive time (milliseconds) hides it after.
        public void Show(int x, int y, int time, int flags, int hwnd)
        {
            _hideTimer.Stop();
            _tip.ShowTip(x, y);
            if (time > 0)
            {
                _hideTimer.Interval = time;
                _hideTimer.Start();
            }
        }

        public void Hide()
        {
            _hideTimer.Stop();
            _tip.HideTip();
        }

        // 1 while the tip is shown, else 0.
        public int IsVisible()
        {
            return _tip.TipForm.Visible ? 1 : 0;
        }
    }
}
