using Sage.AOF;
using System.Reflection;

namespace Sage.Business.Shared
{
    //This is the Agent Factory it will allow the classes to be found as resources.
    public class SharedAgentFactory : ResourceAgentFactory
    {
        //provide name of resource file containing types, and the assembly to load the types from (in this case, us).
        public SharedAgentFactory()
            : base(@"Sage.Business.Shared.XmlDataUpdatesServiceAgents", Assembly.GetExecutingAssembly())
        {
        }
    }
}
