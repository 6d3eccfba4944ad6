using System;
using System.Data;
using System.IO;
using NUnit.Framework;

namespace Sage.Data.CRE
{
	/// <summary>
	/// The developer key check: a connection string whose devid is not the product's key opens
	/// without write capability, and the bridge refuses every write.
	/// </summary>
	[TestFixture]
	public class WriteKeyTests
	{
		[Test]
		public void LicensedInfoStillCannotWriteWithoutTheDeveloperKey()
		{
			string folder = Path.Combine(Path.GetTempPath(), "WriteKeyTests-" + Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(folder);
			EstimatingEstimateConnectionInfo info = new EstimatingEstimateConnectionInfo(folder);
			info.SetFlag(ConnectionFlags.LicenseKeys, new string[] { "00000000-0000-0000-0000-000000000000" });
			StringAssert.Contains("devid={00000000-0000-0000-0000-000000000000};", info.ConnectionString);

			tsDbConnection connection = new tsDbConnection();
			try
			{
				connection.ConnectionString = info.ConnectionString;
				connection.Open();
				tsDbCommand command = connection.CreateCommand();
				command.CommandText = "INSERT INTO ZZ_FILE_SCAN_DATA (FILENAME) VALUES ('A')";
				InvalidOperationException refused = Assert.Throws<InvalidOperationException>(delegate { command.ExecuteNonQuery(); });
				Assert.AreEqual("You do not have write permission.", refused.Message);
			}
			finally
			{
				connection.Close();
				Directory.Delete(folder, true);
			}
		}
	}
}
