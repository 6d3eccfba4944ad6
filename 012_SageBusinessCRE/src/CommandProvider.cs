/*
 * Maps a command name to the text of a stored-procedure call, built from an assembly path resolved
 * once by the static constructor and a fixed class name. Only "createFile" is known; any other
 * name gives an empty string.
 */
namespace Sage.Business.CRE
{
    using System;
    using Sage.Data.AOF;

    public class CommandProvider : IDbCommands
    {
        static readonly string _assembly;
        static readonly string _className;

        static CommandProvider()
        {
            _assembly = Sage.Configuration.PathRegistrar.ResolveUrl("tsPath://Shared/Sage.Business.CRE.StoredProcedures.dll");
            _className = "Sage.Business.CRE.StoredProcedures";
        }

        public string Command(string commandName)
        {
            string commandText = string.Empty;

            switch (commandName)
            {
                case "createFile" :
                    // The call names three typed parameters, in order: name, dictionary and
                    // fileCode.
                    commandText = string.Format("Call {0};{1};spCreateFile [!String:@name] [!String:@dictionary] [!Int32:@fileCode]", _assembly, _className);
                    break;
            }
            return commandText;
        }
    }
}
