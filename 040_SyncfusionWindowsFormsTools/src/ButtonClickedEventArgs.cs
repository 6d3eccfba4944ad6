using System;
using System.Windows.Forms;
using Syncfusion.Windows.Forms.Grid;
namespace Syncfusion.Windows.Forms.Tools
{
	/// <summary>
	/// Indicates the event arguments for the ButtonClicked event.
	/// </summary>
	public class ButtonClickedEventArgs:System.EventArgs
	{
		private ButtonEditChildButton clickedButtonValue;

		/// <summary>
		/// Initializes new instance of ButtonClickedEventArgs
		/// </summary>
		public ButtonClickedEventArgs()
		{
			// Gives the parameterless form a non-null ClickedButton, so handlers can read it
			// without a null check.
			clickedButtonValue=new ButtonEditChildButton();
		}

		/// <summary>
		/// Initializes new instance of ButtonClickedEventArgs with the specified ButtonEditChildButton.
		/// </summary>
		public ButtonClickedEventArgs(ButtonEditChildButton value):this()
		{
			// Overwrites the default button made by this(), so ClickedButton holds whatever was
			// passed, including null.
			clickedButtonValue=value;
		}

		/// <summary>
		/// Gets or sets the clicked ButtonEditChildButton.
		/// </summary>
		public ButtonEditChildButton ClickedButton
		{
			get
			{
				return clickedButtonValue;
			}
			set
			{
				clickedButtonValue=value;
			}
		}
	}
}
