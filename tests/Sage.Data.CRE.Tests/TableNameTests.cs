using System.IO;
using NUnit.Framework;

namespace Sage.Data.CRE.Transactional
{
	/// <summary>
	/// Table names of data files and the names linking a gateway file to its PVData folder.
	/// </summary>
	[TestFixture]
	public class TableNameTests
	{
		[Test]
		public void TableNameIsExtensionFileAndRecordTypeInCapitals()
		{
			string path = Path.Combine(Path.Combine(Path.GetTempPath(), "jobs"), "main.dat");
			Assert.AreEqual("DAT_MAIN_COST_CODE", TableNameServices.GetTableName(path, " Cost -- Code"));
		}

		[Test]
		public void GatewayAndDataFolderNamesInvertEachOther()
		{
			string root = Path.GetTempPath();
			string gateway = Path.Combine(root, "ACME.DAT");
			string folder = PervasiveDataFileInfo.DataFolderFromGateway(gateway);
			Assert.AreEqual(Path.Combine(Path.Combine(root, "PVData"), "ACME_DAT"), folder);
			Assert.AreEqual(gateway, PervasiveDataFileInfo.GatewayFromDataFolder(folder));
			Assert.AreEqual("ACME", PervasiveDataFileInfo.FileNameFromGateway(gateway));
		}
	}
}
