using System;
using System.Runtime.InteropServices;

namespace Sage.ApplicationServices.UI
{
	/// <summary>
	/// A modal dialog a COM client shows: its title, and Show/ShowDialog returning 1 when it
	/// finished, 0 otherwise.
	/// </summary>
	[ComVisible(true)]
	public interface ITSModalDialog
	{
		string Text { get; set; }
		int Show();
		int ShowDialog(IntPtr parentHandle);
	}

	/// <summary>
	/// The archive (move data) wizard as a COM client sets it up: the XML naming its data types and
	/// pages, the icon, the connection and the sizes.
	/// </summary>
	[ComVisible(true)]
	public interface IArchiveWizard
	{
		string XML { set; }
		void SetIcon(string module, int resourceID);
		void SetIconWithIndex(string module, int iconIndex);
		void SetCurrentConnection(object currentConnectionInfo);
		void SetClientSize(int width, int height);
		void SetMinimumSize(int width, int height);
	}
}
