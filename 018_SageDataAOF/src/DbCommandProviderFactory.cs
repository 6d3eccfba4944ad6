using System;
using System.Globalization;

using Sage.Activation;
using Sage.Diagnostics;

namespace Sage.Data.AOF {
  /// <summary>
  /// Defers creating the command provider until it is first requested, so a registration whose
  /// assembly cannot load costs nothing unless it is used.
  /// </summary>
  internal class DbCommandProviderFactory {
    /// <summary>
    ///   Constructor: stores the assembly and type information
    ///   while deferring creation of the object characterized
    ///   by this information until the GetProvider property
    ///   is invoked
    /// </summary>
    public DbCommandProviderFactory(string assembly, string type, string codebase) {
      // check parameters
      ArgumentValidator.ValidateNonEmptyString(assembly, "assembly", this.GetType().Name);
      ArgumentValidator.ValidateNonEmptyString(type, "type", this.GetType().Name);
      // store parameters
      _assembly = assembly;
      _type = type;
      // A null codebase is stored as empty so that CreateProvider can test its length without a
      // null check.
      _codebase = (codebase != null ? codebase : String.Empty);
    }

    /// <summary>
    ///   Gets an instance of an IDbCommands object. The actual instance is 
    ///   created on an as-needed basis; right now we only support the creation
    ///   of .NET objects
    /// </summary>
    /// <returns>Instance of an IDbCommands object</returns>
    public IDbCommands GetProvider {
      get {
        // If creation failed before, _provider is still null and each access tries again, logging
        // the failure each time; callers can receive null.
        if ( _provider == null )
          CreateProvider();

        return _provider;
      }
    }

    /// <summary>
    ///   create provider implied by the assembly/codebase information. If the
    ///   assembly fails to load, information about the exception will be logged to
    ///   the Event Log
    /// </summary>
    private void CreateProvider() {
      try {
        // A non-empty codebase selects the overload that loads the assembly from that location.
        if ( _codebase.Length > 0 )
          _provider = (IDbCommands) (TypeFactory.CreateDotNetComponent(_assembly, _type, _codebase));
        else
          _provider = (IDbCommands) (TypeFactory.CreateDotNetComponent(_assembly, _type));

        // release storage
        _assembly = null;
        // These fields are cleared only after a successful creation; after that, _provider is
        // non-null and this method is not reached again.
        _type = null;
        _codebase = null;
      }
      catch( Exception exc ) {
        string strMessage = null;
        // The fields are still set here because they are cleared only on success, so the message
        // can name them.
        if ( _codebase.Length > 0 )
          strMessage = String.Format(CultureInfo.CurrentCulture, StringTable.GetString("ErrorCreatingCommandProviderWithCodebaseFormat"), _assembly, _type, _codebase, exc.Message);
        else
          strMessage = String.Format(CultureInfo.CurrentCulture, StringTable.GetString("ErrorCreatingCommandProviderFormat"), _assembly, _type, exc.Message);

        // The exception is logged and swallowed, so the getter returns null rather than throwing.
        EventLogger.WriteMessage(this.GetType().Name, strMessage, MessageType.Error);
      }
    }

    // storage
    private string _assembly;
    private string _type;
    private string _codebase;

    // created proxy
    private IDbCommands _provider;
  };
}
