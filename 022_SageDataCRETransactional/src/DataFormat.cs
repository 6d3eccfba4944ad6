/*
 * Decides whether text is formatted, meaning it holds any character that is not a letter or digit.
 */
using System.Runtime.InteropServices;

namespace Sage.Data.CRE.Transactional
{
	/// <summary>
	/// Special utility class for the TSMarshal CRE provider.
	/// </summary>
	public sealed partial class DataFormat
	{
		[return: MarshalAs(UnmanagedType.U1)]
		private bool IsFormatted(string text)
		{
			int index = 0;
			bool formatted = false;
			// Empty text skips the loop and returns false; "AB-12" stops at index 2.
			if (index < text.Length)
			{
				do
				{
					if (!char.IsLetterOrDigit(text, index))
					{
						formatted = true;
						break;
					}
					index++;
				}
				while (index < text.Length);
			}
			return formatted;
		}
	}
}
