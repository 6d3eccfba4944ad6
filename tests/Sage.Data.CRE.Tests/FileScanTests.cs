/*
 * Checks a FileScanner set up like the accounting connection's. A DataFileFilter lets through only
 * files that have a PVData folder with a dictionary. It reports the others, and PVData folders
 * that have no gateway file, as rows of a corrupt-files table. Each test gets its own temporary
 * folder from SetUp, and TearDown deletes it. Other tests check value filters on a DataTableCursor
 * under a German culture, and how DatabaseManager lists, opens and clears the tables it is given.
 */
using System;
using System.Collections;
using System.Data;
using System.Globalization;
using System.IO;
using System.Threading;
using NUnit.Framework;

namespace Sage.Data.CRE.Transactional
{
	/// <summary>
	/// The file scan of a data folder as the accounting connection wires it (FileScanner with
	/// DataFileFilter, rejects and orphan PVData folders into the corrupt-files table), and the
	/// tables of a connection listed and opened through DatabaseManager.
	/// </summary>
	[TestFixture]
	public class FileScanTests
	{
		/// <summary>
		/// The temporary root is new for each test, so tests never share files.
		/// </summary>
		private string _root;

		[SetUp]
		public void Make()
		{
			_root = Path.Combine(Path.GetTempPath(), "FileScanTests-" + Guid.NewGuid().ToString("N"));
			// In this layout TS.CTL has a folder with a dictionary, AP.GLG has a folder but no
			// dictionary, GL.GLG has no folder, and OLD_GLG has no OLD.GLG gateway.
			foreach (string dir in new string[] { "PVData/TS_CTL", "PVData/AP_GLG", "PVData/OLD_GLG" })
			{
				Directory.CreateDirectory(At(dir));
			}
			foreach (string file in new string[] { "TS.CTL", "PVData/TS_CTL/CTL.dct", "GL.GLG", "AP.GLG", "GL.TXT" })
			{
				// The files are empty, yet TS.CTL still passes, so the checks below depend on
				// names and folders alone.
				System.IO.File.WriteAllText(At(file), "");
			}
		}

		[TearDown]
		public void Remove()
		{
			Directory.Delete(_root, true);
		}

		private string At(string relative)
		{
			return Path.Combine(_root, relative);
		}

		/// <summary>
		/// Hooks the corrupt table's AddRow to the filter's rejection handler before the cursor is
		/// built, so every file the filter rejects becomes a row.
		/// </summary>
		private CorruptDataFilesTable Scan(out FileScanCursor files)
		{
			CorruptDataFilesTable corrupt = new CorruptDataFilesTable("ZZ_FILE_SCAN_CORRUPT_DATA");
			FileScanner scan = new FileScanner();
			DataFileFilter filter = new DataFileFilter(_root);
			filter.ExcludedFound = new DataFileFilter.ExcludedFileFoundHandler(corrupt.AddRow);
			scan.Filter = filter;
			// Only TS.CTL and *.GLG are specified, so GL.TXT never reaches the filter.
			scan.AddSpecification(_root, "TS.CTL", new object[] { typeof(XioDataFile), true });
			scan.AddSpecification(_root, "*.GLG", new object[] { typeof(XioDataFile), true });
			// The corrupt table's own folder spec finds PVData folders that have no gateway, such
			// as OLD_GLG, which a scan of files cannot see.
			corrupt.AddFolderSpec(_root, "*.GLG");
			corrupt.ScanForCorruptFiles();
			files = new FileScanCursor(null, scan);
			return corrupt;
		}

		[Test]
		public void FilesWithoutDataFolderOrDictionaryAndFoldersWithoutGatewayAreCorrupt()
		{
			FileScanCursor files;
			CorruptDataFilesTable corrupt = Scan(out files);
			// Only TS.CTL passes. It becomes file 1, with its name split at the dot into FILENAME
			// and EXTENSION.
			Assert.IsTrue(files.FetchFirst());
			Assert.AreEqual(new object[] { 1, At("TS.CTL"), "TS", "CTL" },
				new object[] { files.RecordBuffer["FILE_ID"], files.RecordBuffer["FULLNAME"], files.RecordBuffer["FILENAME"], files.RecordBuffer["EXTENSION"] });
			Assert.IsFalse(files.FetchNext());

			// Sorting by FILENAME lines the rows up with the expected values: AP has no
			// dictionary, GL has no PVData folder and OLD has no gateway.
			DataRow[] rows = corrupt.Table.Select("", "FILENAME");
			Assert.AreEqual(new string[] { "AP", "GL", "OLD" }, Array.ConvertAll(rows, r => (string)r["FILENAME"]));
			Assert.AreEqual(new object[] { (int)CorruptionStatus.NoDataDictionary, (int)CorruptionStatus.NoPVData, (int)CorruptionStatus.NoGateway },
				Array.ConvertAll(rows, r => r["STATUS"]));
			Assert.AreEqual("Gateway file is missing", rows[2]["STATUS_STRING"]);
		}

		[Test]
		public void AFileWithoutExtensionIsRejectedForItsMissingDictionary()
		{
			// README gets a PVData folder of its own name, but it has no extension and is still
			// rejected.
			Directory.CreateDirectory(At("PVData/README"));
			System.IO.File.WriteAllText(At("README"), "");
			CorruptDataFilesTable corrupt = new CorruptDataFilesTable("ZZ_FILE_SCAN_CORRUPT_DATA");
			DataFileFilter filter = new DataFileFilter(_root);
			filter.ExcludedFound = new DataFileFilter.ExcludedFileFoundHandler(corrupt.AddRow);
			// UseThisFile is called directly, without a scanner, so both the rejection and its row
			// come from the filter alone.
			Assert.IsFalse(filter.UseThisFile(At("README")));
			Assert.AreEqual((int)CorruptionStatus.NoDataDictionary, corrupt.Table.Rows[0]["STATUS"]);
		}

		[Test]
		public void TableCursorsFilterNumbersAndDatesWhateverTheCulture()
		{
			DataTable costs = new DataTable("COSTS");
			costs.Columns.Add("ID", typeof(int));
			costs.Columns.Add("AMOUNT", typeof(double));
			costs.Columns.Add("STARTED", typeof(DateTime));
			costs.PrimaryKey = new DataColumn[] { costs.Columns["ID"] };
			costs.Rows.Add(1, 1500.5, new DateTime(2024, 3, 1));
			costs.Rows.Add(2, 980.25, new DateTime(2024, 3, 13));
			// Rows 1 and 2: the amount filter keeps only ID 1 (1500.5 > 1000.5), and the date
			// filter keeps only ID 2, the later of the two dates.
			DataTableCursor cursor = new DataTableCursor(null, costs);
			ValueFilter amount = new ValueFilter();
			amount._fieldNumber = cursor.FieldSchema.GetFieldNum("AMOUNT");
			amount._compareOperator = FilterCompareOperator.GreaterThan;
			amount._value = 1000.5;
			ValueFilter started = new ValueFilter();
			started._fieldNumber = cursor.FieldSchema.GetFieldNum("STARTED");
			started._compareOperator = FilterCompareOperator.GreaterThan;
			started._value = new DateTime(2024, 3, 5);

			CultureInfo culture = Thread.CurrentThread.CurrentCulture;
			// de-DE uses a comma as its decimal separator and a different date layout, so the
			// filters must not depend on culture-formatted text. The old culture is restored in
			// finally.
			Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
			try
			{
				// SetFilter replaces the earlier filter. If the date filter were added to the
				// amount filter, no row would pass, but the second fetch finds ID 2.
				cursor.SetFilter(new ArrayList(new ValueFilter[] { amount }), false);
				Assert.IsTrue(cursor.FetchFirst());
				Assert.AreEqual(new object[] { 1, 1 }, new object[] { cursor.RecordCount, cursor.RecordBuffer["ID"] });
				cursor.SetFilter(new ArrayList(new ValueFilter[] { started }), false);
				Assert.IsTrue(cursor.FetchFirst());
				Assert.AreEqual(new object[] { 1, 2 }, new object[] { cursor.RecordCount, cursor.RecordBuffer["ID"] });
			}
			finally
			{
				Thread.CurrentThread.CurrentCulture = culture;
			}
		}

		[Test]
		public void TablesAreListedOpenedByNameAndBrokenWhenCleared()
		{
			FileScanCursor files;
			CorruptDataFilesTable corrupt = Scan(out files);
			// The manager gets two sources: the corrupt table, added directly, and a text factory
			// holding TS.NAM.
			DatabaseManager db = new DatabaseManager("Test", null);
			db.AddTable(corrupt.Table);
			TextFileCursorFactory text = new TextFileCursorFactory(null);
			text.Add(new NamFile("NAM_TS_FILE_TYPES", At("TS.NAM")));
			db.AddFactory(text);

			// The list holds three entries even though only two sources were added.
			IDataCursor tables = db.Tables();
			Assert.AreEqual(3, tables.RecordCount);
			// A lower-case name still matches on FetchEQ, and CursorFactory below accepts one too,
			// so table names are looked up without regard to case.
			tables.RecordBuffer["TABLE_NAME"] = "nam_ts_file_types";
			Assert.IsTrue(tables.FetchEQ());
			Assert.AreEqual("TEXT_FILE", tables.RecordBuffer["TABLE_TYPE"]);

			IDataCursor corruptRows = db.CursorFactory("zz_file_scan_corrupt_data", CursorMode.ReadOnly, true);
			Assert.AreEqual(3, corruptRows.RecordCount);
			// An unknown table name throws ArgumentException instead of returning a cursor.
			Assert.Throws<ArgumentException>(() => db.CursorFactory("NO_SUCH_TABLE", CursorMode.ReadOnly, true));
			// ClearAll breaks every cursor the manager handed out, including the table list, so
			// none of them can be used afterwards.
			db.ClearAll();
			Assert.AreEqual(CursorState.Broken, corruptRows.State);
			Assert.AreEqual(CursorState.Broken, tables.State);
		}
	}
}
