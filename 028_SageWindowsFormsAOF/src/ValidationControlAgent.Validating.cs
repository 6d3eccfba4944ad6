using System;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;

namespace Sage.Windows.Forms.AOF
{
	public partial class ValidationControlAgent
	{
		/// <summary>
		/// A control is validating on its own (.NET moved the focus within one container): the
		/// outcome is kept, so the click that follows (c_Click) takes it rather than validating
		/// the control again. While the agent drives the validation itself (FireValidation) there
		/// is nothing to keep.
		/// </summary>
		private void c_Validating(object sender, CancelEventArgs e)
		{
			if (!connected || _validating)
				return;

			_lastResult = new DictionaryEntry(sender, e);
		}
	}
}
