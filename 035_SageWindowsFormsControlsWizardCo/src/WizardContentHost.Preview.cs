using System.Windows.Forms;

namespace Sage.Windows.Forms.Controls.WizardComponent
{
	public sealed partial class WizardContentHost
	{
		/// <summary>
		/// A page shown for preview takes no input, so nothing of the client's state changes.
		/// </summary>
		private void PrepareForPreviewMode(UserControl ctrl)
		{
			ctrl.Enabled = false;
		}
	}
}
