using System;
using System.Resources;
using System.Reflection;
using System.Text;

namespace Sage.Data.AOF
{
  /// <summary>
  /// Access to localized message formats embedded in this assembly under the StringTable resource
  /// name.
  /// </summary>
  internal class StringTable
  {
    /// <summary>
    /// Constructor
    /// </summary>
    private StringTable() {}

    /// <summary>
    /// GetString: retrieves an indexed string from the resource object
    /// </summary>
    /// <param name="id">Index of the string to retrieve</param>
    /// <returns>The indexed string if found in the Resource object, else a null
    /// string</returns>
    static public string GetString( string id )
    {
      // A missing id gives null; String.Format then throws ArgumentNullException.
      return _resources.GetString( id );
    }

    /// <summary>
    /// Data members
    /// </summary>
    static private readonly ResourceManager _resources = new ResourceManager("Sage.Data.AOF.StringTable", Assembly.GetExecutingAssembly());

  }
}
