namespace Sage.UI.WindowsAPI
{
	/// <summary>
	/// The Windows SDK macros.
	/// </summary>
	public sealed class Macros
	{
		private Macros() {}

		/// <summary>
		/// One 32-bit value of two 16-bit ones: low in the low word, high in the high word.
		/// </summary>
		public static uint MAKELONG(ushort low, ushort high)
		{
			return (uint)(low | (high << 16));
		}
	}
}
