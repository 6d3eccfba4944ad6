using System;
using System.Windows.Forms;

namespace Sage.AOF
{
	/// <summary>
	/// The keyboard shortcut of the command handled by the method, as a host shows it in its menus
	/// (read with the other Command* attributes, e.g. by MenuExtractor).
	/// </summary>
	[AttributeUsage( AttributeTargets.Method )]
	public sealed class CommandShortcutAttribute : Attribute
	{
		Shortcut _shortcut = Shortcut.None;
		public CommandShortcutAttribute( Shortcut shortcut )
		{
			_shortcut = shortcut;
		}

		public Shortcut Shortcut
		{
			get { return _shortcut; }
		}
	}
}
