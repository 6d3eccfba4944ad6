using System.Reflection;
using System.Resources;

namespace Sage.AOF
{
	/// <summary>
	/// Provides access to the localized strings of this assembly
	/// </summary>
	internal class StringTable
	{
		/// <summary>
		/// Resources are looked up under the name Sage.AOF.StringTable in this assembly, and the
		/// current UI culture selects the localized variant.
		/// </summary>
		private static readonly ResourceManager _resources = new ResourceManager("Sage.AOF.StringTable", Assembly.GetExecutingAssembly());

		private StringTable()
		{
		}

		/// <summary>
		/// Gets the string resource with the given id
		/// </summary>
		/// <param name="id">The resource id</param>
		/// <returns>The localized string</returns>
		public static string GetString(string id)
		{
			// The lookup returns null when the id is not present.
			return _resources.GetString(id);
		}
	}
}
