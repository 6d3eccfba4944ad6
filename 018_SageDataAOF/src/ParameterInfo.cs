/*
 * Holds a fixed description of one command parameter: its name, its database type and its token.
 * The name and the token must be non-empty strings.
 */
using System;
using System.Data;

using Sage.Diagnostics;

namespace Sage.Data.AOF {
  internal class ParameterInfo {
    public ParameterInfo(string name, DbType type, string token) {
      // check parameters
      ArgumentValidator.ValidateNonEmptyString(name, "name", this.GetType().Name);
      ArgumentValidator.ValidateNonEmptyString(token, "token", this.GetType().Name);
      // store parameters
      _name = name;
      _type = type;
      _token = token;
    }

    public string Name {
      get {
        return _name;
      }
    }

    public DbType Type {
      get {
        return _type;
      }
    }

    public string Token {
      get {
        return _token;
      }
    }

    private string    _name;
    private string    _token;
    /// <summary>
    /// This AnsiString initializer is always replaced, because the only constructor assigns the
    /// type argument.
    /// </summary>
    private DbType    _type = DbType.AnsiString;
  }
}
