/*
 * Creates agents by id: "CreateFile" yields a non-query command agent set to the "createFile"
 * command in this assembly's command group, the same name that CommandProvider.Command handles.
 * Any other id returns null.
 */
namespace Sage.Business.CRE
{
    using System.Data.OleDb;

    using Sage.AOF;
    using Sage.Data.AOF;

    public class EntityAgentFactory : IAgentFactory
    {
        private static readonly string commandGroup = "Sage_Business_CRE_DbCommands";

        #region IAgentFactory Members

        public IAgent GetAgent(string agentId)
        {
            IAgent agent = null;
            switch (agentId)
            {
                case "CreateFile" :
                    ExecuteNonQueryCommandAgent nonQueryAgent = new ExecuteNonQueryCommandAgent();
                    nonQueryAgent.CommandGroup = commandGroup;
                    nonQueryAgent.Command = "createFile";
                    agent = nonQueryAgent;
                    break;
            }

            return agent;
        }

        #endregion
    }
}
