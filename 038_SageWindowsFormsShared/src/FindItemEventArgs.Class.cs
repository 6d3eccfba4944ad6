using System;

namespace Sage.Windows.Forms.Shared
{
	/// <summary>
	/// Data of a find/search event (FindItemEventHandler).
	/// </summary>
	public class FindItemEventArgs : EventArgs
	{
	}
}
