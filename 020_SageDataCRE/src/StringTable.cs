namespace Sage.Data.CRE
{
  using System.Resources;
  using System.Reflection;

  /// <summary>
  /// Provides access to the string resources of this assembly.
  /// </summary>
  internal class StringTable
  {
    private StringTable()
    {
    }

		/// <summary>
		/// The resource base name must match the embedded resource name, or lookups throw
		/// MissingManifestResourceException.
		/// </summary>
		private static readonly ResourceManager _resources = new ResourceManager("Sage.Data.CRE.StringTable", Assembly.GetExecutingAssembly());

    public static string GetString(string id)
    {
      // Returns null when the id is not present.
      return _resources.GetString(id);
    }

  }
}
