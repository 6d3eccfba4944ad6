/*
 * Builds a tiny accounting data set with the data engine and reads it back. MakeSystemFolder
 * writes the type lists and two dictionaries into the Accounting.Miscellaneous folder.
 * MakeDataFolder then makes TS.CTL and ACME.JCM from those dictionaries and fills them through
 * Insert, so it must run second. Main reads the rows through tsDbConnection, a procedure compiled
 * from xSQL text and a DataAccessor, then tries a write and prints the InvalidOperationException
 * it gets.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.IO;
using Sage.Configuration;
using Sage.Data.AOF;
using Sage.Data.CRE;
using Sage.Data.CRE.Transactional;

namespace DataEngine
{
	/// <summary>
	/// Makes a small data folder with the engine's own calls (dictionaries, data files made from
	/// them, records through a Transactional connection), then reads it three ways: a select
	/// through tsDbConnection/tsDbCommand, an xSQL procedure compiled at run time, and a
	/// DataAccessor call on its CREPervasive connection info. A write through the provider is
	/// refused, as no developer key ships.
	/// </summary>
	public static class Program
	{
		public static int Main(string[] args)
		{
			// This folder is deleted and made anew by MakeDataFolder, so a folder given here loses
			// its contents.
			string root = args.Length > 0 ? args[0] : Path.Combine(Path.GetTempPath(), "DataEngine-example");
			MakeSystemFolder();
			MakeDataFolder(root);
			Console.WriteLine("1. data folder {0}: TS.CTL and ACME.JCM (table JCM_ACME_COST_CODE, 3 records)", root);

			string connectionString = new AccountingConnectionInfo(root).ConnectionString;
			tsDbConnection connection = new tsDbConnection();
			connection.ConnectionString = connectionString;
			connection.Open();
			tsDbCommand select = connection.CreateCommand();
			select.CommandText = "SELECT CODE, DESCRIPTION, AMOUNT FROM JCM_ACME_COST_CODE WHERE AMOUNT > @least";
			// Of the amounts 1500.50, 2200.00 and 980.25, only codes 100 and 200 are above 1000.
			select.Parameters.Add(new tsDbDataParameter("@least", 1000.0));
			Console.WriteLine("2. {0} ({1})", select.CommandText, connectionString);
			using (IDataReader reader = select.ExecuteReader())
			{
				while (reader.Read())
				{
					Console.WriteLine("   {0} {1,-10} {2,8:0.00}", reader["CODE"], reader["DESCRIPTION"], reader["AMOUNT"]);
				}
			}

			StoredProcedure total = new StoredProcedure();
			// total is filled in by reference from the procedure text.
			SystemStoredProcedures.GenerateStoredProcedure("CREATE PROCEDURE spTotal (@status String) AS SELECT SUM(AMOUNT) FROM JCM_ACME_COST_CODE WHERE STATUS = @status", connection.DataBridge, ref total);
			// "Open" is the status passed; the Open rows are 100 and 200, so the sum is 1500.5 +
			// 2200.0 = 3700.5.
			DataSet sum = (DataSet)total.Execute(new object[] { "Open", connection.DataBridge, 0 });
			Console.WriteLine("3. xSQL spTotal('Open'), compiled as {0}: {1}", total.spClass.GetType().FullName, sum.Tables[0].Rows[0][0]);
			// Closed before the DataAccessor pass, which uses its own connection info on the same
			// folder.
			connection.Close();

			DataAccessor accessor = new DataAccessor(new AccountingConnectionInfo(root));
			DataTable costs = accessor.GetDataTable("RAW_DB_COMMANDS", "SELECT CODE, STATUS FROM JCM_ACME_COST_CODE");
			Console.WriteLine("4. DataAccessor through {0}:", accessor.Provider.GetType().FullName);
			foreach (DataRow row in costs.Rows)
			{
				Console.WriteLine("   {0} {1}", row["CODE"], row["STATUS"]);
			}
			// Changes the first row only in memory; the write-back that follows is what is
			// refused.
			costs.Rows[0]["STATUS"] = "Closed";
			try
			{
				accessor.UpdateFromDataTable("RAW_DB_COMMANDS", "SELECT CODE, STATUS FROM JCM_ACME_COST_CODE", costs);
			}
			catch (InvalidOperationException refused)
			{
				Console.WriteLine("5. update refused: {0}", refused.Message);
			}
			((PervasiveAccessProvider)accessor.Provider).RemoveConnections(new AccountingConnectionInfo(root).ConnectionString);
			return 0;
		}

		/// <summary>
		/// tsPath://Accounting.Miscellaneous: the file types (TS.NAM), applications (TS.APL) and
		/// interfaces (TS.DST), and the dictionaries CTL.dct and JCM.dct.
		/// </summary>
		private static void MakeSystemFolder()
		{
			string misc = PathRegistrar.ResolveUrl("tsPath://Accounting.Miscellaneous");
			// Cleared each run, so the dictionaries and lists never mix with earlier ones.
			if (Directory.Exists(misc)) Directory.Delete(misc, true);
			Directory.CreateDirectory(misc);
			File.WriteAllText(Path.Combine(misc, "TS.NAM"), "JCM Jobs\n");
			File.WriteAllText(Path.Combine(misc, "TS.APL"), "JC Job Cost\n");
			File.WriteAllText(Path.Combine(misc, "TS.DST"), "JC Y N Y A Y GL General Ledger\n");
			DataFolder folder = new DataFolder(misc, CursorMode.Compatible, "", "");
			// CTL.dct has two alpha fields and JCM.dct four, with AMOUNT numeric of 8 bytes and 2
			// decimals; the first field of each is its key.
			Dictionary(folder, Path.Combine(misc, "CTL.dct"), "CT", 'L', "TS", "File Locations",
				Field("FILEABR", "X_ALPHA", 3, 0), Field("DATAPTH", "X_ALPHA", 60, 0));
			Dictionary(folder, Path.Combine(misc, "JCM.dct"), "JC", 'M', "Jobs", "Cost Code",
				Field("CODE", "X_ALPHA", 6, 0), Field("DESCRIPTION", "X_ALPHA", 30, 0), Field("AMOUNT", "X_NUMERIC", 8, 2), Field("STATUS", "X_ALPHA", 10, 0));
			folder.Close();
		}

		/// <summary>
		/// A dictionary of one record type whose first field is its key.
		/// </summary>
		private static void Dictionary(DataFolder folder, string path, string app, char type, string description, string record, params FieldDef[] fields)
		{
			// The definitions go in order: the file, then the record, then the fields.
			List<object> defs = new List<object>();
			FileDef file = new FileDef();
			// Every definition shares file id 1, and the single record covers fields 1 to n, where
			// n is the number of fields given.
			file.FileID = 1;
			file.AppAbbr = app;
			file.FileType = type;
			file.FileDescription = description;
			file.NumRecords = 1;
			file.NumFields = fields.Length;
			RecordDef rd = new RecordDef();
			rd.FileID = 1;
			rd.RecordID = 1;
			rd.RecordDescription = record;
			rd.StartField = 1;
			rd.NumFields = fields.Length;
			// One key field, matching PrimaryKeyField, which is set only on field 1 below.
			rd.NumKeyFields = 1;
			defs.Add(file);
			defs.Add(rd);
			for (int i = 0; i < fields.Length; i++)
			{
				fields[i].FileId = 1;
				// Field ids are 1-based: the first field given gets 1.
				fields[i].FieldId = i + 1;
				fields[i].ClassType = 2;
				fields[i].ClassNum = 1;
				fields[i].PrimaryKeyField = i == 0;
				defs.Add(fields[i]);
			}
			XioDictionaryFile dictionary = new XioDictionaryFile(folder);
			dictionary.Create(path, CursorMode.ReadWrite, defs.ToArray());
			dictionary.Close();
		}

		private static FieldDef Field(string name, string type, int bytes, int decimals)
		{
			FieldDef field = new FieldDef();
			field.FieldName = name;
			field.FieldDescription = name;
			field.FieldType = type;
			field.FieldLength = bytes;
			field.Bytes = bytes;
			// Set for every field, alpha ones too; length and bytes take the same value.
			field.NumericSigned = true;
			field.NumericDecimalPlaces = decimals;
			return field;
		}

		/// <summary>
		/// The data files made from the dictionaries and their records, through a Transactional
		/// connection on the folder.
		/// </summary>
		private static void MakeDataFolder(string root)
		{
			if (Directory.Exists(root)) Directory.Delete(root, true);
			Directory.CreateDirectory(root);
			string misc = PathRegistrar.ResolveUrl("tsPath://Accounting.Miscellaneous");
			IDataConnection connection = ConnectionFactory.CreateConnection("Estimating Database");
			// The connection works on the root folder, while the dictionaries are read from the
			// Miscellaneous folder.
			connection.DatabaseQualifier = root;
			connection.Open();
			connection.CreateFile("TS.CTL", Path.Combine(misc, "CTL.dct"), 0);
			connection.CreateFile("ACME.JCM", Path.Combine(misc, "JCM.dct"), 0);
			// Values go in field order: FILEABR and DATAPTH here, and CODE, DESCRIPTION, AMOUNT
			// and STATUS for the cost codes.
			Insert(connection, "CTL_TS_FILE_LOCATIONS", "JCM", "");
			Insert(connection, "JCM_ACME_COST_CODE", "100", "Site work", 1500.5, "Open");
			Insert(connection, "JCM_ACME_COST_CODE", "200", "Concrete", 2200.0, "Open");
			Insert(connection, "JCM_ACME_COST_CODE", "300", "Framing", 980.25, "Closed");
			connection.Close();
		}

		private static void Insert(IDataConnection connection, string table, params object[] values)
		{
			using (IDataCursor cursor = connection.CreateCursor(table, CursorMode.ReadWrite, true))
			{
				// Cleared first, so the buffer holds only the values given now.
				cursor.RecordBuffer.Clear();
				for (int i = 0; i < values.Length; i++)
				{
					// The i-th value goes to the field at ordinal i, mapped to its field number by
					// the schema; the insert then goes through the cursor's IDataChange side.
					cursor.RecordBuffer[cursor.RecordBuffer.FieldSchema.GetFieldNumByOrdinal(i)] = values[i];
				}
				((IDataChange)cursor).Insert();
			}
		}
	}
}
