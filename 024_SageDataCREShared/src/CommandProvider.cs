using System;
using SD = Sage.Data.AOF;
using Sage.Configuration;

namespace Sage.Data.CRE.Shared
{
    /// <summary>
    /// Translates a logical command name into a "call assembly;type;procedure params" string that
    /// the data layer runs. Holds no state besides fixed defaults, so one instance can serve any
    /// number of lookups.
    /// </summary>
    public class CommandProvider : Sage.Data.AOF.IDbCommands
    {
        #region Private Fields
        string _defaultDataAssembly = "tsPath://Shared/Sage.Data.CRE.Shared.DataStoredProcedures.dll";
		string _defaultSystemAssembly = "tsPath://Shared/Sage.Data.CRE.Shared.SystemStoredProcedures.dll";
        /// <summary>
        /// Both libraries share this single type name, so procedures in either assembly must live
        /// on a class with this full name.
        /// </summary>
        string _defaultType = "Sage.Data.CRE.Shared.StoredProcedures";
        #endregion

        #region Constructor
        public CommandProvider()
        {
        }
        #endregion

        #region IDbCommands Member

        public string Command(string commandName)
        {
            string commandText = "";
            switch (commandName)
            {
                // Call to spFileExistsZZFileScanData 
                //Returns true if the file exists in ZZFileScanData, and is not corrupted
                case "FileExistsNonCorruptOnly": 
                    // The bracketed tokens name the typed parameters (type:@name) that callers
                    // must supply; their names and order have to match the stored procedure's
                    // signature.
                    commandText = string.Format("call {0};{1};spFileExistsZZFileScanData [!String:@filename] [!String:@extension]"
                        , DefaultDataAssembly, DefaultType);  
                    break;

                // Call to spFileExistsZZFileScanCorruptData
                // Returns true if the file exists in ZZFileScanCorruptData
				case "FileExistsCorruptOnly":
                    commandText = string.Format("call {0};{1};spFileExistsZZFileScanCorruptData [!String:@filename] [!String:@extension]"
                        , DefaultDataAssembly, DefaultType);  
                    break;

                // Call to spFileIsNamed
                // Returns true if there is a file in ZZFileScanData who has a value in the NamedFileAbbreviation field
				case "FileIsNamed":
                    commandText = string.Format("call {0};{1};spFileIsNamed [!String:@fileAbbreviation]"
                        , DefaultDataAssembly, DefaultType);  
                    break;

                // Call to spEnableNamedFile
                // Basically returns true if the named file exists.  It also enables or disables the file (toggle).
				case "EnableNamedFile":
                    commandText = string.Format("call {0};{1};spEnableNamedFile [!String:@fileAbbreviation] [!Boolean:@enable]"
                        , DefaultDataAssembly, DefaultType);  
                    break;

                // Call to spApplicationInstalled
                // Returns True if the given application has its IsInstalled flag set to True
                case "ApplicationInstalled":
                    // Unlike every other command, this one resolves against the system procedure
                    // library rather than the data library, so moving it would look up
                    // spApplicationInstalled in the wrong assembly.
                    commandText = string.Format("call {0};{1};spApplicationInstalled [!String:@abbr]"
                        , DefaultSystemAssembly, DefaultType);
                    break;

                // Call to spInterfaceActive
                case "InterfaceActive":
                    commandText = string.Format("call {0};{1};spInterfaceActive [!String:@sourceApp] [!String:@destApp]"
                        , DefaultDataAssembly, DefaultType);
                    break;

                // Call to spApplicationInterface
                case "GetApplicationInterface":
                    commandText = string.Format("call {0};{1};spApplicationInterface [!String:@abbr]"
                        , DefaultDataAssembly, DefaultType);
                    break;

                // Call to spAllInterfaces
                case "GetAllInterfaceSettings":
                    commandText = string.Format("call {0};{1};spAllInterfaces"
                        , DefaultDataAssembly, DefaultType);
                    break;

                // Call to spFieldCodeSectionCount
				case "GetFieldCodeSectionCount":
                    // Field codes are passed as UInt16, so values outside 0 to 65535 cannot be
                    // sent.
                    commandText = string.Format("call {0};{1};spFieldCodeSectionCount [!UInt16:@fieldCode]"
                        , DefaultDataAssembly, DefaultType);
                    break;

                // Call to spFieldCodeSections
				case "GetFieldCodeSections":
					commandText = string.Format("call {0};{1};spFieldCodeSections [!UInt16:@fieldCode]"
						, DefaultDataAssembly, DefaultType);
					break;

                // Call to spFieldCodeSectionLength
				case "GetFieldCodeSectionLength":
					commandText = string.Format("call {0};{1};spFieldCodeSectionLength [!UInt16:@fieldCode] [!UInt16:@fieldSection]"
						, DefaultDataAssembly, DefaultType);
					break;

            }

            // An unrecognised or null command name falls through every case and yields an empty
            // string rather than throwing, so callers must check for "" themselves.
            return commandText;
        }

        #endregion

        #region Property Stubs

        /// <summary>
        /// Return DefaultDataAssembly
        /// </summary>
        /// <returns>System.String</returns>
        string DefaultDataAssembly
        {
            get
            {
                // Resolved on each call instead of cached, so a change to the registered paths is
                // picked up by the next command built.
                return Sage.Configuration.PathRegistrar.ResolveUrl(_defaultDataAssembly);
            }
        }

        /// <summary>
        /// Return DefaultSystemAssembly
        /// </summary>
        /// <returns>System.String</returns>
		string DefaultSystemAssembly
		{
			get
			{
				return Sage.Configuration.PathRegistrar.ResolveUrl(_defaultSystemAssembly);
			}
		}

        /// <summary>
        /// Return DefaultType
        /// </summary>
        /// <returns>System.String</returns>
        string DefaultType
        {
            get
            {
                return _defaultType;
            }
        }

        #endregion
    }
}
