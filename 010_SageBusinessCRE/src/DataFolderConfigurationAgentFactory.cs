/*
 * A ResourceAgentFactory fixed to the service name
 * "Sage.Business.CRE.DataFolderConfigurationService" and to the assembly that holds this class. It
 * adds no behaviour of its own beyond what the base class does with these two values.
 */
using System.Windows.Forms;

using Sage.AOF;
using Sage.Business.AOF;
using Sage.Data.AOF;

using System.Reflection;

using Sage.Data.CRE;
using Sage.Configuration;

namespace Sage.Business.CRE
{
	public class DataFolderConfigurationAgentFactory : ResourceAgentFactory
	{
		public DataFolderConfigurationAgentFactory() : base ("Sage.Business.CRE.DataFolderConfigurationService",
			System.Reflection.Assembly.GetExecutingAssembly())
		{
		}
	}
}
