// Stand-in for Interop.tsAuthInterfaces.ISecurityManager and the security manager COM server
// (ProgID tsGoldSecurityManager.SecurityManager): the groups and operators (users) of the
// accounting system, as name/value pairs (ID, full name). They are read from Security.xml in the
// accounting system folder (the value "System Directory" of HKLM Software\Solvinor\General):
//   <Security>
//     <Group ID="ADMIN" Name="Administrators"/>
//     <User ID="SMITH" Name="John Smith"/>
//   </Security>
// With no such file there are no groups or operators. It only lists; it checks no one.
using System.IO;
using System.Runtime.InteropServices;
using System.Xml;
using Interop.tsComUtils;
using Microsoft.Win32;

namespace Interop.tsAuthInterfaces
{
    public interface ISecurityManager
    {
        // IPairCollection of group ID and group full name.
        object GetGroups();

        // IPairCollection of operator login and full name.
        object GetUsers();
    }

    [ProgId("tsGoldSecurityManager.SecurityManager")]
    public class SecurityManagerClass : ISecurityManager
    {
        public object GetGroups()
        {
            return Read("Group");
        }

        public object GetUsers()
        {
            return Read("User");
        }

        private static PairCollectionClass Read(string element)
        {
            var pairs = new PairCollectionClass();
            string file = SecurityFile;
            if (file == null || !File.Exists(file))
                return pairs;
            var document = new XmlDocument();
            document.Load(file);
            foreach (XmlElement item in document.DocumentElement.GetElementsByTagName(element))
                pairs.Add(item.GetAttribute("ID"), item.GetAttribute("Name"));
            return pairs;
        }

        private static string SecurityFile
        {
            get
            {
                using (RegistryKey key = Registry.LocalMachine.OpenSubKey(@"Software\Solvinor\General"))
                {
                    string folder = key != null ? key.GetValue("System Directory") as string : null;
                    return folder != null && folder.Length > 0 ? Path.Combine(folder, "Security.xml") : null;
                }
            }
        }
    }
}
