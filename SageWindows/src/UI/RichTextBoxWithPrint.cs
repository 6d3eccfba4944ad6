using System;
using System.Windows.Forms;

namespace Sage.UI.CommonControls
{
	/// <summary>
	/// A rich text box that, when ProvideContextMenu is set, gives its user a Copy / Select All
	/// context menu.
	/// </summary>
	public class RichTextBoxWithPrint : RichTextBox
	{
		public bool ProvideContextMenu
		{
			get { return ContextMenu != null; }
			set
			{
				if (!value)
				{
					ContextMenu = null;
					return;
				}
				ContextMenu = new ContextMenu();
				ContextMenu.MenuItems.Add("&Copy", delegate { Copy(); });
				ContextMenu.MenuItems.Add("Select &All", delegate { SelectAll(); });
			}
		}
	}
}
