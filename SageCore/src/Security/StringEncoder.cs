using System;

namespace Sage.Security
{
	/// <summary>
	/// Stand-in for the product's key encoder, whose encoding is not in the tree: decoding is
	/// refused.
	/// </summary>
	public sealed class StringEncoder
	{
		private StringEncoder() {}

		public static string DecodeKey(string encoded)
		{
			throw new NotSupportedException("The key decoder is not available.");
		}
	}
}
