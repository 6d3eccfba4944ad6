// Stand-in for Syncfusion.Windows.Forms.Tools.ComboBoxBase, ComboDropDown and
// ComboBoxBaseDataBound (Syncfusion.Tools): combo boxes. ComboBoxBase is a Windows Forms ComboBox
// (it is its own ListControl) that may show another control (PopupControl, such as a
// GridListControl) as its drop-down; ComboDropDown has the text box's MaxLength and TextAlign;
// ComboBoxBaseDataBound lists a data source's items.
using System.Windows.Forms;

namespace Syncfusion.Windows.Forms.Tools
{
    public class ComboBoxBase : ComboBox
    {
        // The list of the items.
        public ListControl ListControl => this;

        // The control shown as the drop-down instead of the list.
        public Control PopupControl { get; set; }

        protected override void OnDropDown(System.EventArgs e)
        {
            base.OnDropDown(e);
            if (PopupControl == null)
                return;
            DroppedDown = false;
            var popup = new ToolStripDropDown { AutoSize = false, Size = new System.Drawing.Size(Width, 150) };
            popup.Items.Add(new ToolStripControlHost(PopupControl) { AutoSize = false, Size = popup.Size });
            popup.Show(this, 0, Height);
        }
    }

    public class ComboDropDown : ComboBoxBase
    {
        private HorizontalAlignment _textAlign = HorizontalAlignment.Left;

        // Kept only: a Windows Forms ComboBox aligns its text to the left.
        public HorizontalAlignment TextAlign
        {
            get { return _textAlign; }
            set { _textAlign = value; }
        }
    }

    public class ComboBoxBaseDataBound : ComboDropDown
    {
    }
}
