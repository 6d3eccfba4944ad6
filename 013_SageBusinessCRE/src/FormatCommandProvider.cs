/*
 * Resolves the two command names the data layer asks for into "call" statements that invoke the
 * accounting custom-list and section stored procedures named in StoredProc. Any other name raises
 * ArgumentException.
 */
using System;

using Sage.Data.AOF;

namespace Sage.Business.CRE
{
    public class FormatCommandProvider : IDbCommands
    {
        private string _spCustomLists;
        private string _spSections;

        public FormatCommandProvider() 
        {
            _spCustomLists = string.Format("call {0}", StoredProc.AccountingCustomListsSp);
            _spSections = string.Format("call {0}", StoredProc.AccountingSectionsSp);
        }

        #region IDbCommands Members

        public string Command(string commandName)
        {
            string command = "";

			switch(commandName)
			{
				case "spCustomLists":
					command = _spCustomLists;
					break;
				case "spSections":
					command = _spSections;
					break;
				// Names are matched case-sensitively, so a name such as "SPSections" also ends up
				// here.
				default:
				{
					string message = string.Format(
						"Command {0} is not recognized the FormatCommandProvider type", 
						commandName);
					throw new ArgumentException( message );
				}
            }

            return command;
        }
        #endregion
    }

}
