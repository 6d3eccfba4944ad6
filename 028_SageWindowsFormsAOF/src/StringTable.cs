namespace Sage.Windows.Forms.AOF{
	using System.Resources;
	using System.Reflection;

	/// <summary>
	/// Summary description for StringTable.
	/// </summary>
	internal class StringTable
	{
		// ===========================================================================================================================================
		// == Members
		// ===========================================================================================================================================
		/// <summary>
		/// resource manager - its pointing to the string resource file...
		/// </summary>
		private static readonly ResourceManager _resources = new ResourceManager("Sage.Windows.Forms.AOF.StringTable",Assembly.GetExecutingAssembly());	

		/// <summary>
		/// Constructs a new StringTable object
		/// </summary>
		private StringTable()
		{
		}

		/// <summary>
		/// Get string from resource file using id name
		/// </summary>
		/// <param name="id">id name from definitions in StringTable class</param>
		/// <returns>value for a particular id</returns>
		public static string GetString(string id) 
		{
			// ResourceManager returns null when the id is missing from the table; the base name
			// must match the embedded resource's namespace-qualified name.
			return _resources.GetString(id);
		}
	}
}
