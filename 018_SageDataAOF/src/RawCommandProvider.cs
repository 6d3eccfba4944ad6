/*
 * Returns each command name unchanged as its own command text.
 */
using Sage.AOF;

namespace Sage.Data.AOF {
  internal class RawCommandProvider : IDbCommands {
    public RawCommandProvider() {}

    public string Command(string commandName) {
      return commandName;
    }
  }
}
