using System;
using System.Collections.Generic;
using System.IO;
using NUnit.Framework;
using Sage.Configuration;
using Sage.Data.CRE.Transactional;
using static Sage.Data.CRE.DataFiles;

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
					"Custom Lists", 2, new string[] { "FLDCOD U2 Field code", "LSTIDX U4", "LSTITEM A20 Item", "LSTDEF B Default" }));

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
				Dictionary(df, jcm, jobs);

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
			Sage.Data.AOF.Tests.Installer.ProvidersAndCommandMaps();
		}
	}
}
