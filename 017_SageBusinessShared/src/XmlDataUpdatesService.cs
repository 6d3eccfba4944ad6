/*
 * A Sage.AOF service whose agent factory loads the types listed in the XmlDataUpdatesServiceAgents
 * resource from the assembly of the instance's runtime type, and which returns fixed license
 * strings.
 */
using Sage.AOF;
using System.Reflection;

namespace Sage.Business.Shared
{
    public class XmlDataUpdatesService : ServiceBase
    {
        public XmlDataUpdatesService()
            : base()
        {

        }
        protected override void InitializeFactory()
        {
            this.Factory = new ResourceAgentFactory(@"Sage.Business.Shared.XmlDataUpdatesServiceAgents", this.GetType().Assembly);
        }

        protected override string RuntimeLicense { get { return "RUNTIME-LICENSE-KEY-PLACEHOLDER"; } }
        protected override string DeveloperLicense { get { return "DEVELOPER-LICENSE-KEY-PLACEHOLDER"; } }
    }
}
