/*
 * Window message numbers as int constants, the type Win32Window's PostMessage and SendMessage
 * take.
 */
namespace Sage.UI.WindowsAPI
{
	/// <summary>
	/// Window message numbers.
	/// </summary>
	public sealed class Win32Const
	{
		public const int WM_CLOSE = 0x0010;
		public const int WM_KEYDOWN = 0x0100;
		public const int WM_SYSKEYDOWN = 0x0104;

		private Win32Const() {}
	}
}
