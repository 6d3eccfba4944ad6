using System;
using System.Windows.Forms;
using Sage.Windows.Forms.Shared;

namespace Sage.Windows.Forms.Shared
{
	/// <summary>
	/// Delegate for find/search events.
	/// </summary>
	public delegate void FindItemEventHandler(object sender, FindItemEventArgs e);
}
