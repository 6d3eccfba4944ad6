using System.Windows.Forms;

namespace Sage.Windows.Forms.Shared
{
	/// <summary>
	/// SuperTargetButton is a button that gives the specific behavior of 
	/// receiving focus whenever it receives an access key (mnemonic).
	/// 
	/// This allows 'Help' or 'Close' buttons on a form that uses the required
	/// control extender to be hit even before a required control has actually been set, because
	/// the super target controls that the extender evaluates during the validate cycle
	/// are those that are currrently in the focused state.
	/// </summary>
	public class SuperTargetButton : Button
	{
		public SuperTargetButton()
		{
		}

		/// <summary>
		/// When the user presses the access key, this method is called.
		/// The override gives focus to the class, and then calls the base
		/// class to process the message.
		/// </summary>
		/// <param name="charCode">Access key character passed to the class.</param>
		/// <returns>True if the character was processed as a mnemonic, false otherwise.</returns>
		protected override bool ProcessMnemonic(char charCode)
		{
			// Focus is taken before the base handles the mnemonic so the required extender sees
			// this button as focused during the validation the click starts.
			if (UseMnemonic && IsMnemonic(charCode, Text))
			{
				Focus();
			}
			return base.ProcessMnemonic (charCode);
		}
	}
}
