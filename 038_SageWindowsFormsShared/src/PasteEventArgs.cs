using System;

namespace Sage.Windows.Forms.Shared
{
	/// <summary>
	/// Text about to be pasted into a combo; a handler may replace it (for example with the text
	/// formatted as the field expects).
	/// </summary>
	public class PasteEventArgs : EventArgs
	{
		private string _text;

		public PasteEventArgs(string text)
		{
			_text = text;
		}

		public string Text
		{
			get { return _text; }
			set { _text = value; }
		}
	}

	public delegate void PasteHandler(object sender, PasteEventArgs args);
}
