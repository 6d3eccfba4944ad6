using System;
using System.Collections.Generic;
using System.IO;
using NUnit.Framework;
using Sage.Configuration;
using Sage.Data.CRE.Transactional;

namespace Sage.Data.CRE
{
	/// <summary>
	/// A fixture with a new test data folder and a tsDbConnection open on it for each test.
	/// </summary>
	public abstract class OpenDataFolder
	{
		protected string _root;
		protected tsDbConnection _connection;

		[SetUp]
		public void Open()
		{
			_root = TestDataFolder.Make();
			_connection = TestDataFolder.Connect(_root);
		}

		[TearDown]
		public void Close()
		{
			_connection.Close();
			TestDataFolder.Remove(_root);
		}
	}

	/// <summary>
	/// Makes the data the job tests run on, with the engine's own calls on the stand-in store:
	/// dictionaries (XioDictionaryFile.Create), data files made from them and their records (a
	/// Transactional connection's CreateFile and cursors). The system folder
	/// tsPath://Accounting.Miscellaneous (registered by this project's tsPaths.xml) gets the text
	/// tables TS.NAM, TS.APL, TS.DST, the field overrides TS.dct.ovr and the dictionaries CTL.dct
	/// and JCM.dct; tsPath://Accounting.DefaultData the CreateFile template JCM.def. Both are made
	/// once per run. A data folder holds the control file TS.CTL (company information, file
	/// locations, sections, interfaces, custom lists) and the job file ACME.JCM (table
	/// JCM_ACME_COST_CODE, three cost codes, an alternate key on DESCRIPTION).
	/// </summary>
	public static class TestDataFolder
	{
		public const string CostCodes = "JCM_ACME_COST_CODE";
		private static bool _systemMade;

		public static string Miscellaneous
		{
			get { return PathRegistrar.ResolveUrl("tsPath://Accounting.Miscellaneous"); }
		}

		/// <summary>
		/// A new data folder under the temp folder.
		/// </summary>
		public static string Make()
		{
			MakeSystem();
			string root = Path.Combine(Path.GetTempPath(), "cre-" + Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(root);
			IDataConnection con = Open(root);
			try
			{
				con.CreateFile("TS.CTL", Path.Combine(Miscellaneous, "CTL.dct"), 0);
				con.CreateFile("ACME.JCM", Path.Combine(Miscellaneous, "JCM.dct"), 0);
				Insert(con, "CTL_TS_COMPANY_INFORMATION", "CMPNAME", "Acme Builders", "CMPCITY", "Springfield");
				Insert(con, "CTL_TS_FILE_LOCATIONS", "FILEABR", "JCM", "ASKNAME", true);
				Insert(con, "CTL_TS_SECTIONS", "FLDCODE", 7, "SECTION", 1, "CNDESC", "Division", "CSLEN", 3, "CNPUNCT", "-", "CNTCAP", true);
				Insert(con, "CTL_TS_SECTIONS", "FLDCODE", 7, "SECTION", 2, "CNDESC", "Account", "CSLEN", 4, "CNTRJ", true);
				Insert(con, "CTL_TS_INTERFACES", "SRCAPPL", "JC", "DSTAPPL", "GL", "CRTENTR", true, "UPDCTRL", 1);
				Insert(con, "CTL_TS_CUSTOM_LISTS", "FLDCOD", 9, "LSTIDX", 1, "LSTITEM", "Open", "LSTDEF", true);
				Insert(con, "CTL_TS_CUSTOM_LISTS", "FLDCOD", 9, "LSTIDX", 2, "LSTITEM", "Closed");
				Insert(con, CostCodes, "CODE", "100", "DESCRIPTION", "Site work", "ACCOUNT", "SIT  42", "AMOUNT", 1500.5, "STATUS", "Open", "PHASE", 1, "STARTED", new DateTime(2024, 3, 1));
				Insert(con, CostCodes, "CODE", "200", "DESCRIPTION", "Concrete", "ACCOUNT", "CON 117", "AMOUNT", 2200.0, "STATUS", "Open", "PHASE", 2);
				Insert(con, CostCodes, "CODE", "300", "DESCRIPTION", "Framing", "ACCOUNT", "FRM   8", "AMOUNT", 980.25, "STATUS", "Closed", "PHASE", 2);
			}
			finally
			{
				con.Close();
			}
			return root;
		}

		public static void Remove(string root)
		{
			if (Directory.Exists(root)) Directory.Delete(root, true);
		}

		/// <summary>
		/// An open provider connection on the folder, from its accounting connection info.
		/// </summary>
		public static tsDbConnection Connect(string root)
		{
			tsDbConnection connection = new tsDbConnection();
			connection.ConnectionString = new AccountingConnectionInfo(root).ConnectionString;
			connection.Open();
			return connection;
		}

		/// <summary>
		/// A Transactional connection over a folder's data files, as the engine serves them.
		/// </summary>
		private static IDataConnection Open(string folder)
		{
			IDataConnection con = ConnectionFactory.CreateConnection("Estimating Database");
			con.DatabaseQualifier = folder;
			con.Open();
			return con;
		}

		/// <summary>
		/// Inserts one record of name/value pairs through a cursor of the connection.
		/// </summary>
		private static void Insert(IDataConnection con, string table, params object[] values)
		{
			using (IDataCursor cursor = con.CreateCursor(table, CursorMode.ReadWrite, true))
			{
				cursor.RecordBuffer.Clear();
				for (int i = 0; i < values.Length; i += 2)
				{
					cursor.RecordBuffer[(string)values[i]] = values[i + 1];
				}
				((IDataChange)cursor).Insert();
			}
		}

		/// <summary>
		/// The system folders, once per run.
		/// </summary>
		public static void MakeSystem()
		{
			if (_systemMade) return;
			string misc = Miscellaneous;
			if (Directory.Exists(misc)) Directory.Delete(misc, true);
			Directory.CreateDirectory(misc);
			File.WriteAllText(Path.Combine(misc, "TS.NAM"), "JCM Jobs ACME\n");
			File.WriteAllText(Path.Combine(misc, "TS.APL"), "JC Job Cost USE_RLS\nGL General Ledger BATCH_TOTALS UPDATES\n");
			File.WriteAllText(Path.Combine(misc, "TS.DST"), "JC Y N Y A Y GL General Ledger\n");
			File.WriteAllText(Path.Combine(misc, "TS.dct.ovr"),
				"<Overrides><FieldOverride TABLE_NAME=\"" + CostCodes + "\" FIELD_NAME=\"DESCRIPTION\" FIELD_DESCRIPTION=\"What the code is for\" REQUIRED=\"true\"/></Overrides>");

			DataFolder df = new DataFolder(misc, CursorMode.Compatible, "", "");
			try
			{
				Dictionary(df, Path.Combine(misc, "CTL.dct"), Definitions("CT", 'L', "TS",
					"Company Information", 1, new string[] { "CMPNAME A30 Company name", "ADDR1 A30", "ADDR2 A30", "CMPCITY A20 City", "CMPSTAT A2", "CMPZIP A10",
						"CMPPHN A12", "ACTMTHD S2", "BTCHTOT B", "SECID A8", "DFTYPE S2", "CMPFAX A12", "CMPEML A40", "CMPWA A40", "DATAFID A8" },
					"File Locations", 1, new string[] { "FILEABR A3 File type", "FILECOD U2", "ASKNAME B", "DATAPTH A60 Data path" },
					"Sections", 2, new string[] { "FLDCODE U2 Field code", "SECTION U2 Section", "CNDESC A20 Description", "CSTYPE U2", "CSLEN U2 Length",
						"CNPUNCT A1 Punctuation", "CNTDEC A1", "CNTRJ B Right justify", "CNTCAP B Capitals" },
					"Interfaces", 2, new string[] { "SRCAPPL A2 Source", "DSTAPPL A2 Destination", "CRTENTR B", "UPDCTRL S2", "CTRLTOT B" },
					"Custom Lists", 2, new string[] { "FLDCOD U2 Field code", "LSTIDX U4", "LSTITEM A20 Item", "LSTDEF B Default" }).ToArray());

				List<object> jobs = Definitions("JC", 'M', "Jobs", "Cost Code", 1, new string[] { "CODE A6 Cost code", "DESCRIPTION A30 Description",
					"ACCOUNT A7 Account", "AMOUNT D2 Amount", "STATUS A10 Status", "PHASE L Phase", "STARTED T Started" });
				Change(jobs, "ACCOUNT", delegate(ref FieldDef f) { f.Formatted = true; f.CorrespondenceCode = 7; });
				Change(jobs, "STATUS", delegate(ref FieldDef f) { f.Formatted = true; f.AlphaChoice = true; f.CorrespondenceCode = 9; });
				Change(jobs, "PHASE", delegate(ref FieldDef f) { f.NumItems = 2; });
				FileDef file = (FileDef)jobs[0];
				file.NumAltKeys = 1;
				file.NumAuthDefs = 1;
				jobs[0] = file;
				KeyDef byDescription = new KeyDef();
				byDescription.FileID = 1;
				byDescription.KeyID = 1;
				byDescription.KeyDescription = "By description";
				byDescription.RecordNum = 1;
				byDescription.NumFields = 1;
				byDescription.FieldNum1 = 2;
				AuthDef access = new AuthDef();
				access.FileID = 1;
				access.AuthID = 1;
				access.AuthDescription = "Cost code access";
				access.RecordNum = 1;
				jobs.AddRange(new object[] { byDescription, access, Item(6, 1, "PRE", "Preconstruction"), Item(6, 2, "CON", "Construction") });
				string jcm = Path.Combine(misc, "JCM.dct");
				Dictionary(df, jcm, jobs.ToArray());

				// The CreateFile template JCM.def: the store of a data file made from the dictionary.
				string defaults = PathRegistrar.ResolveUrl("tsPath://Accounting.DefaultData");
				if (Directory.Exists(defaults)) Directory.Delete(defaults, true);
				Directory.CreateDirectory(defaults);
				XioDataFile template = new XioDataFile(df);
				template.Create(Path.Combine(defaults, "JCM.JCM"), jcm, 0, 0, 0, CursorMode.New);
				template.Close();
				File.Copy(Path.Combine(defaults, "PVData", "JCM_JCM", "JCM.dct"), Path.Combine(defaults, "JCM.def"));
			}
			finally
			{
				df.Close();
			}
			_systemMade = true;
		}

		private static void Dictionary(DataFolder df, string path, params object[] defs)
		{
			XioDictionaryFile dct = new XioDictionaryFile(df);
			dct.Create(path, CursorMode.ReadWrite, defs);
			dct.Close();
		}

		private delegate void FieldChange(ref FieldDef field);

		/// <summary>
		/// The definitions of a dictionary of one file: its FileDef, then for each record (a
		/// description, its number of key fields and its fields) a RecordDef and FieldDefs. A field
		/// is "NAME TYPE [Description]", TYPE being A&lt;length&gt; text, S&lt;bytes&gt; or
		/// U&lt;bytes&gt; a signed or unsigned whole number, D&lt;places&gt; a decimal number, B a
		/// check box, L a list, T a date.
		/// </summary>
		private static List<object> Definitions(string app, char type, string description, params object[] records)
		{
			List<object> defs = new List<object>();
			FileDef file = new FileDef();
			file.FileID = 1;
			file.AppAbbr = app;
			file.FileType = type;
			file.FileDescription = description;
			defs.Add(file);
			for (int r = 0; r < records.Length; r += 3)
			{
				string[] fields = (string[])records[r + 2];
				RecordDef rd = new RecordDef();
				rd.FileID = 1;
				rd.RecordID = r / 3 + 1;
				rd.RecordDescription = (string)records[r];
				rd.StartField = file.NumFields + 1;
				rd.NumFields = fields.Length;
				rd.NumKeyFields = (int)records[r + 1];
				defs.Add(rd);
				foreach (string spec in fields)
				{
					string[] parts = spec.Split(new char[] { ' ' }, 3);
					int size = parts[1].Length > 1 ? int.Parse(parts[1].Substring(1)) : 1;
					FieldDef f = new FieldDef();
					f.FileId = 1;
					f.FieldId = ++file.NumFields;
					f.FieldName = parts[0];
					f.FieldDescription = parts.Length > 2 ? parts[2] : parts[0];
					f.ClassType = 2;
					f.ClassNum = rd.RecordID;
					f.PrimaryKeyField = f.FieldId < rd.StartField + rd.NumKeyFields;
					f.FieldType = parts[1][0] == 'A' ? "X_ALPHA" : parts[1][0] == 'B' ? "X_CHECKBOX" : parts[1][0] == 'L' ? "X_LIST" : parts[1][0] == 'T' ? "X_DATE" : "X_NUMERIC";
					f.FieldLength = size;
					f.Bytes = parts[1][0] == 'D' ? 8 : parts[1][0] == 'L' ? 2 : size;
					f.NumericSigned = parts[1][0] != 'U';
					f.NumericDecimalPlaces = parts[1][0] == 'D' ? size : 0;
					defs.Add(f);
				}
				file.NumRecords++;
			}
			defs[0] = file;
			return defs;
		}

		private static void Change(List<object> defs, string name, FieldChange change)
		{
			int i = defs.FindIndex(d => d is FieldDef && ((FieldDef)d).FieldName == name);
			FieldDef f = (FieldDef)defs[i];
			change(ref f);
			defs[i] = f;
		}

		private static ItemAlpha Item(int field, int id, string abbreviation, string description)
		{
			ItemAlpha i = new ItemAlpha();
			i.FileID = 1;
			i.FieldID = field;
			i.ID = id;
			i.Abbreviation = abbreviation;
			i.Description = description;
			return i;
		}
	}

	/// <summary>
	/// Makes the system folders and installs the shipped Providers and CommandMaps files (as an
	/// installer would, into &lt;CommonApplicationData&gt;/Sage/Data) before any test runs.
	/// </summary>
	[SetUpFixture]
	public class SystemSetUp
	{
		[OneTimeSetUp]
		public void Install()
		{
			TestDataFolder.MakeSystem();
			string installed = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Sage", "Data");
			foreach (string folder in new string[] { "Providers", "CommandMaps" })
			{
				Directory.CreateDirectory(Path.Combine(installed, folder));
				foreach (string file in Directory.GetFiles(Path.Combine(TestContext.CurrentContext.TestDirectory, "Sage", "Data", folder), "*.xml"))
				{
					File.Copy(file, Path.Combine(installed, folder, Path.GetFileName(file)), true);
				}
			}
		}
	}
}
