/*
 * Reads the text tables of the system folder through a system provider connection, and writes a
 * NAM_TS_FILE_TYPES record back through an engine cursor. It then checks the file scan tables of
 * data folders. Each data-folder test builds its own folder, adds an empty BROKEN.JCM with no
 * PVData folder, and releases the folder in finally.
 */
using System;
using System.Data;
using System.IO;
using NUnit.Framework;
using Sage.Data.CRE.Transactional;

namespace Sage.Data.CRE
{
	/// <summary>
	/// The text-file tables of the system folder through the system connection (TS.NAM saved back
	/// through its cursor), and the file scans of a data folder, whose data files give the table
	/// names.
	/// </summary>
	[TestFixture]
	public class SystemTablesTests
	{
		/// <summary>
		/// Fills a new DataSet through an adapter on the given connection and returns its first
		/// table.
		/// </summary>
		private static DataTable Select(tsDbConnection connection, string select)
		{
			DataSet result = new DataSet();
			tsDbDataAdapter adapter = new tsDbDataAdapter();
			adapter.SelectCommand = connection.CreateCommand();
			adapter.SelectCommand.CommandText = select;
			adapter.Fill(result);
			return result.Tables[0];
		}

		[Test]
		public void SystemConnectionServesTheTextTablesAndSavesFileTypes()
		{
			tsDbConnection system = new tsDbConnection();
			system.ConnectionString = new SystemConnectionInfo().ConnectionString;
			system.Open();
			try
			{
				// The TS.APL line "JC Job Cost USE_RLS" gives the name Job Cost with USING_RLS
				// set.
				DataRow job = Select(system, "SELECT * FROM APL_TS_APPLICATIONS WHERE APPL_ABBR = 'JC'").Rows[0];
				Assert.AreEqual(new object[] { "Job Cost", true }, new object[] { job["APPL_NAME"], job["USING_RLS"] });
				DataRow link = Select(system, "SELECT * FROM DST_TS_INTERFACES").Rows[0];
				// The single TS.DST line gives source JC, destination GL and update type 1.
				Assert.AreEqual(new object[] { "JC", "GL", 1 }, new object[] { link["SOURCE_APPL"], link["DESTINATION_APPL"], link["UPDATE_TYPE"] });
				DataRow type = Select(system, "SELECT * FROM NAM_TS_FILE_TYPES").Rows[0];
				Assert.AreEqual(new object[] { "JCM", 1, "ACME" }, new object[] { type["FILE_TYPE"], type["NUM_NAMES"], type["NAME_0"] });
			}
			finally
			{
				system.Close();
			}

			string nam = Path.Combine(TestDataFolder.Miscellaneous, "TS.NAM");
			// An engine connection named System is used here instead of the provider, so that the
			// cursor can update the text file.
			IDataConnection connection = ConnectionFactory.CreateConnection("System");
			connection.Open();
			try
			{
				using (IDataCursor types = connection.CreateCursor("NAM_TS_FILE_TYPES", CursorMode.ReadWrite, true))
				{
					types.RecordBuffer["FILE_TYPE"] = "JCM";
					// FetchEQ on FILE_TYPE puts the cursor on the JCM line before the change.
					Assert.IsTrue(types.FetchEQ());
					types.RecordBuffer["DESCRIPTION"] = "Jobfiles";
					((IDataChange)types).Update();
					// Update rewrites TS.NAM straight away, as a single line.
					Assert.AreEqual(new string[] { "JCM Jobfiles ACME" }, File.ReadAllLines(nam));
					// Jobs is written back because MakeSystem builds TS.NAM only once per run, and
					// other tests expect that text.
					types.RecordBuffer["DESCRIPTION"] = "Jobs";
					((IDataChange)types).Update();
				}
			}
			finally
			{
				connection.Close();
			}
		}

		[Test]
		public void DataFilesAreScannedCorruptOnesSetApartAndTablesNamedAfterThem()
		{
			string root = TestDataFolder.Make();
			// An empty data file with no PVData folder is set apart as NoPVData.
			File.WriteAllText(Path.Combine(root, "BROKEN.JCM"), "");
			tsDbConnection connection = TestDataFolder.Connect(root);
			try
			{
				DataTable files = Select(connection, "SELECT FILENAME, EXTENSION, FULLNAME FROM ZZ_FILE_SCAN_DATA");
				// TS.CTL comes first and ACME.JCM second.
				Assert.AreEqual(new object[] { "TS", "CTL", "ACME", "JCM" }, new object[] { files.Rows[0][0], files.Rows[0][1], files.Rows[1][0], files.Rows[1][1] });
				// The table name is built from the extension, the file name and the record type,
				// giving the cost-code table's name.
				Assert.AreEqual(TestDataFolder.CostCodes, TableNameServices.GetTableName((string)files.Rows[1]["FULLNAME"], "Cost Code"));
				DataRow corrupt = Select(connection, "SELECT * FROM ZZ_FILE_SCAN_CORRUPT_DATA").Rows[0];
				Assert.AreEqual(new object[] { "BROKEN", (int)CorruptionStatus.NoPVData }, new object[] { corrupt["FILENAME"], corrupt["STATUS"] });
			}
			finally
			{
				connection.Close();
				TestDataFolder.Remove(root);
			}
		}

		[Test]
		public void ARebuildListsOnlyTheFilesStillCorrupt()
		{
			string root = TestDataFolder.Make();
			File.WriteAllText(Path.Combine(root, "BROKEN.JCM"), "");
			tsDbConnection connection = TestDataFolder.Connect(root);
			try
			{
				Assert.AreEqual(1, Select(connection, "SELECT * FROM ZZ_FILE_SCAN_CORRUPT_DATA").Rows.Count);
				// Deleting the broken file and then creating a data file leads to a new scan,
				// which finds no corrupt files.
				File.Delete(Path.Combine(root, "BROKEN.JCM"));
				connection.DataBridge.CreateFile("BETA", "JCM", 2);
				Assert.AreEqual(0, Select(connection, "SELECT * FROM ZZ_FILE_SCAN_CORRUPT_DATA").Rows.Count);
			}
			finally
			{
				connection.Close();
				TestDataFolder.Remove(root);
			}
		}
	}
}
