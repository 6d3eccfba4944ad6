// Stand-in for Syncfusion.Drawing.BrushInfo (Syncfusion.Shared), as 008_HMDARAW uses it:
// a solid fill colour given to a grid style's Interior.
using System.Drawing;

namespace Syncfusion.Drawing
{
    public class BrushInfo
    {
        public BrushInfo(Color color)
        {
            BackColor = color;
        }

        public Color BackColor { get; }
    }
}
