using System.Drawing;
using System.Windows.Forms;

namespace Sage.Windows.Drawing
{
	/// <summary>
	/// Drawing helpers shared by the screens.
	/// </summary>
	public sealed class GlobalUIHelpers
	{
		private GlobalUIHelpers()
		{
		}

		/// <summary>
		/// Paints a button (any control, as event handlers pass it) in the colour r, g, b; a sender
		/// that is no control is left as it is.
		/// </summary>
		public static void SetButtonBackground(object sender, int r, int g, int b)
		{
			Control control = sender as Control;
			if (control != null)
			{
				control.BackColor = Color.FromArgb(r, g, b);
			}
		}
	}
}
