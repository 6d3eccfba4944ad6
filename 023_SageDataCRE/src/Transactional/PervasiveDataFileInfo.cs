using System;
using System.IO;

namespace Sage.Data.CRE.Transactional
{
	/// <summary>
	/// Name rules linking a gateway file to its data folder, e.g. "C:\Co\ACME.DAT" pairs with
	/// "C:\Co\PVData\ACME_DAT".
	/// </summary>
	public class PervasiveDataFileInfo
	{
		/// <summary>
		/// Returns the subfolder name appended to a Pervasive gateway file to locate
		/// the collection of data files that come with it.
		/// </summary>
		public static string DataSubfolder()
		{
			return "PVData";
		}

		/// <summary>
		/// Extracts the file extension from a Pervasive gateway file.
		/// </summary>
		public static string ExtensionFromGateway(string gateway)
		{
			string ext = Path.GetExtension(gateway);
			string ret = ext.TrimStart('.');
			return ret;
		}

		/// <summary>
		/// Extracts the file name from a Pervasive gateway file.
		/// </summary>
		public static string FileNameFromGateway(string gateway)
		{
			FileInfo fi = new FileInfo(gateway);
			// The last occurrence of the extension is removed: "ACME.DAT" gives "ACME".
			string ret = fi.Name.Remove(fi.Name.LastIndexOf(fi.Extension), fi.Extension.Length);
			return ret;
		}

		/// <summary>
		/// Regenerates the name of the data subfolder from the name of the Pervasive
		/// gateway file.
		/// </summary>
		public static string DataFolderFromGateway(string gateway)
		{
			FileInfo fi = new FileInfo(gateway);
			string netname = fi.Name.Remove(fi.Name.LastIndexOf(fi.Extension), fi.Extension.Length);
			string netext = fi.Extension.TrimStart('.');
			string datafolder = string.Format("{0}_{1}", netname, netext);
			string ret = Path.Combine(Path.Combine(fi.DirectoryName, DataSubfolder()), datafolder);
			return ret;
		}

		/// <summary>
		/// Regenerates the name of a Pervasive gateway file from the gateway's data
		/// subfolder.
		/// </summary>
		public static string GatewayFromDataFolder(string dataFolder)
		{
			// Inverts DataFolderFromGateway: "C:\Co\PVData\ACME_DAT" gives "C:\Co\ACME.DAT". Only
			// the first two underscore-separated parts are used, and a name with no underscore
			// throws IndexOutOfRangeException.
			DirectoryInfo di = new DirectoryInfo(dataFolder);
			string subfolder = di.Name;
			string[] parts = subfolder.Split('_');
			string filename = parts[0];
			string extension = parts[1];
			string parentDir = di.Parent.Parent.FullName;
			string gatewayFile = string.Format("{0}.{1}", filename, extension);

			string ret = Path.Combine(parentDir, gatewayFile);
			return ret;
		}
	}
}
