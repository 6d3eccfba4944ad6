// Stand-in for solroRenDataObjects.Configuration, the activation configuration that
// 041_weldeVik's ActivationGridControl shows and validates. The file is the configuration as
// XmlSerializer writes it:
//   <Configuration><RegistrationName>...</RegistrationName>
//     <AccountingApps><AccountingApp><ScreenName>GL</ScreenName>...</AccountingApp></AccountingApps>
//   </Configuration>
// The activation codes are a licence check whose code is not here: validation refuses every
// entry, so it never passes and nothing is saved through it.
using System.Collections.Generic;
using System.IO;
using System.Xml.Serialization;

namespace solroRenDataObjects
{
    public class Configuration
    {
        private static readonly XmlSerializer Serializer = new XmlSerializer(typeof(Configuration));

        public string RegistrationName { get; set; }

        public List<AccountingApp> AccountingApps { get; set; } = new List<AccountingApp>();

        public static Configuration DeSerialize(string xmlFile)
        {
            using (FileStream stream = File.OpenRead(xmlFile))
            {
                return (Configuration)Serializer.Deserialize(stream);
            }
        }

        public void Serialize(string xmlFile)
        {
            using (FileStream stream = File.Create(xmlFile))
            {
                Serializer.Serialize(stream, this);
            }
        }

        // Checks every entry against the registration name; each is refused. A requirement is
        // missing while no accepted entry has its screen name.
        public bool ValidateActivationInfo(out string message, bool activateAll, bool upgrade)
        {
            foreach (AccountingApp app in AccountingApps)
                app.ValidateActivationInfo(RegistrationName, activateAll);
            foreach (AccountingApp app in AccountingApps)
                foreach (FeatureRequirement requirement in app.FeatureRequirements)
                    requirement.IsMissing = !AccountingApps.Exists(a => a.ScreenName == requirement.ScreenName && a.IsValidActivationInfo);
            message = "The activation information was refused: activation codes cannot be checked here.";
            return false;
        }
    }
}
