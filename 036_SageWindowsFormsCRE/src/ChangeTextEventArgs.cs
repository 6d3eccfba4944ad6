using System;

namespace Sage.Windows.Forms.CRE
{
	/// <summary>
	/// Event data carrying one text string from a wizard page to its listener; the constructor
	/// stores the value as given, so it may be null.
	/// </summary>
	public sealed class ChangeTextEventArgs : EventArgs
	{
		#region Member Variables
			private string _text = string.Empty;
		#endregion
		#region	Public Methods
			/// <summary>
			/// ArchiveWizard sends a text in string regarding a change in count in each page
			/// </summary>
			/// <param name="text"></param>
			public ChangeTextEventArgs( string text )
			{
				_text = text;
			}
			#region	Public Properties
				/// <summary>
				///  Get/Set the count and journal info from different UI elements
				/// </summary>
				public string Text
				{
					get { return _text; }
					set { _text = value; }
				}
			#endregion
		#endregion
	}
}
