// Stand-in for solroRenDataObjects.AccountingApp: one accounting application of the activation
// configuration, with its uses and activation code and the flags that say whether its row is
// shown (Visible) and its cells can be entered (EnableUses, EnableActivationCode), 1 for yes.
// Its check of the activation code against the registration name is a licence check that is not
// here: it refuses every code and says so in ToolTipText.
using System.Collections.Generic;
using System.Xml.Serialization;

namespace solroRenDataObjects
{
    public class AccountingApp
    {
        public string ScreenName { get; set; }

        public string FullAppName { get; set; }

        public string NumUses { get; set; } = "0";

        public string ActivationCode { get; set; } = "";

        public int PreActivated { get; set; }

        public int Visible { get; set; } = 1;

        public int EnableUses { get; set; } = 1;

        public int EnableActivationCode { get; set; } = 1;

        public List<FeatureRequirement> FeatureRequirements { get; set; } = new List<FeatureRequirement>();

        [XmlIgnore]
        public bool IsValidActivationInfo { get; private set; }

        [XmlIgnore]
        public string ToolTipText { get; private set; } = "";

        // Uses are entered (not empty, not 0) but no activation code.
        [XmlIgnore]
        public bool HasNumUsesButNoActCode
        {
            get { return !string.IsNullOrEmpty(NumUses) && NumUses != "0" && string.IsNullOrEmpty(ActivationCode); }
        }

        public bool ValidateActivationInfo(string registrationName, bool activateAll)
        {
            IsValidActivationInfo = false;
            if (string.IsNullOrEmpty(ActivationCode))
                ToolTipText = "No activation code is entered for " + FullAppName + ".";
            else
                ToolTipText = "The activation code for " + FullAppName + " is refused: activation codes cannot be checked here.";
            return false;
        }
    }
}
