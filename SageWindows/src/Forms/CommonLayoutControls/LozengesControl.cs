using System.Drawing;
using System.Windows.Forms;

namespace Sage.Windows.Forms.CommonLayoutControls
{
	/// <summary>
	/// The lozenge area of the application header: the header's own colour until lozenges are
	/// put into it.
	/// </summary>
	public class LozengesControl : UserControl
	{
		public LozengesControl()
		{
			BackColor = Color.Transparent;
			Size = new Size(160, 48);
		}
	}
}
