using System;

namespace Sage.Configuration
{
	/// <summary>
	/// Stand-in for the product's password transformer, whose algorithm is not in the tree: it
	/// refuses every call.
	/// </summary>
	public sealed class SDTransformer
	{
		public enum Direction
		{
			Encode,
			Decode
		}

		private SDTransformer() {}

		public static string Transform(string text, Direction direction)
		{
			throw new NotSupportedException("The password transformer is not available.");
		}
	}
}
