/*
 * Exposes read-only product lookups to COM clients through the ICOMEnabledProductManifest
 * interface, with fixed GUIDs for the class and the interface. Each call builds a fresh
 * ProductManifest from the file on disk, finds a suite by exact name and version, finds the
 * product within it, and reads one value. Any exception along that path is swallowed, including
 * the one raised when a suite or product is missing, and the caller gets an empty string or false
 * instead.
 */
using System.Runtime.InteropServices;

namespace Sage.Services
{
    /// <summary>
    /// COMEnabledProductManifest Class.
    /// </summary>
    [Guid("6B503FF1-67B0-4f28-A695-BCD03BF31E98")]
    [ComVisible(true)]
    public class COMEnabledProductManifest : ICOMEnabledProductManifest
    {
        #region IProduct Members
        public string GetProductVersion(string suitename, string suiteversion, string productname)
        {
            string returnValue = "";
            try
            {
                // Passing true makes the constructor load the manifest file, and if the file is
                // absent or unreadable it writes a new one, so even a lookup can create the folder
                // and file.
                ProductManifest pm = new ProductManifest(true);
                // GetSuite and GetProduct return null when nothing matches, so the chained member
                // access throws and the catch below turns that into "".
                returnValue = pm.GetSuite(suitename, suiteversion).GetProduct(productname).Version;
            }
            catch (System.Exception)
            {
                returnValue = "";
            }
            return returnValue;
        }

        public string GetProductCurrentVersion(string suitename, string suiteversion, string productname)
        {
            string returnValue = "";
            try
            {
                ProductManifest pm = new ProductManifest(true);
                // Reads CurrentVersion rather than Version, which Product.ApplyPatch sets to the
                // applied patch's PatchVersion.
                returnValue = pm.GetSuite(suitename, suiteversion).GetProduct(productname).CurrentVersion;
            }
            catch (System.Exception)
            {
                returnValue = "";
            }
            return returnValue;
        }

        public bool HasProduct(string suitename, string suiteversion, string productname)
        {
            bool returnValue = false;
            try
            {
                ProductManifest pm = new ProductManifest(true);
                Suite s = pm.GetSuite(suitename, suiteversion);
                // When the suite is missing, s is null and this line throws, so the empty catch
                // leaves the result false.
                Product p = s.GetProduct(productname);
                if (p != null)
                    returnValue = true;
            }
            catch 
            {
            }
            return returnValue;
        }
        #endregion
    }

    /// <summary> Interface declaration for ICOMEnabledProductManifest Interface. </summary>
    [Guid("589EC5D1-1174-4251-8CFF-120F8420D957")]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [ComVisible(true)]
    public interface ICOMEnabledProductManifest
    {
        string GetProductVersion(string suitename, string suiteversion, string productname);
        string GetProductCurrentVersion(string suitename, string suiteversion, string productname);
        bool HasProduct(string suitename, string suiteversion, string productname);
    }
}
