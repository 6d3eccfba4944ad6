// Stand-in for Syncfusion.Drawing.BrushInfo (Syncfusion.Shared), as 008_HMDARAW and the grid
// agents use it: a solid fill colour given to a grid style's Interior (ForeColor is the pattern
// colour of the real brush; a solid brush keeps it only).
using System.Drawing;

namespace Syncfusion.Drawing
{
    public class BrushInfo
    {
        public BrushInfo()
        {
        }

        public BrushInfo(Color color)
        {
            BackColor = color;
        }

        public Color BackColor { get; set; }

        public Color ForeColor { get; set; }
    }
}
