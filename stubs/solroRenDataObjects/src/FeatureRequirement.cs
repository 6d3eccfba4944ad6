// Stand-in for solroRenDataObjects.FeatureRequirement: an accounting application (by screen
// name) that another one needs; IsMissing is set when the configuration is validated.
using System.Xml.Serialization;

namespace solroRenDataObjects
{
    public class FeatureRequirement
    {
        public string ScreenName { get; set; }

        [XmlIgnore]
        public bool IsMissing { get; set; }
    }
}
