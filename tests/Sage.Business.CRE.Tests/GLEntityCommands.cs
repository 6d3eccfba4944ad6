using Sage.AOF;
using Sage.Data.AOF;

namespace Sage.Business.CRE.Tests
{
	/// <summary>
	/// GL_Entity_Commands: GLBaseAccountsCountForBaseAccountId counts the base accounts of id
	/// @baseAccountId into BaseAccountsCount.
	/// </summary>
	public class GLEntityCommands : IAgentFactory
	{
		public IAgent GetAgent(string agentId)
		{
			GetScalarDataAgent count = new GetScalarDataAgent();
			count.CommandGroup = DataAccessor.RawCommandsGroup;
			count.Command = "SELECT COUNT(BSBASE) FROM GLM_MASTER_BASE_ACCOUNT WHERE BSBASE = '[!String:@baseAccountId]'";
			count.ResultingObjectName = "BaseAccountsCount";
			return agentId == "GLBaseAccountsCountForBaseAccountId" ? count : null;
		}
	}
}
