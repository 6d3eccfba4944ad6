using System;
using System.Collections;
using System.IO;
using Sage.Configuration;
using Sage.Data.CRE;
using Sage.Data.CRE.Transactional;

namespace Sage.Business.CRE.Tests
{
	/// <summary>
	/// Makes the sample company tsPath://TestData/Construction the first commit's tests name, with
	/// the engine's own calls on the stand-in store (XioDictionaryFile.Create, a Transactional
	/// connection's CreateFile and cursors): TS.CTL (company, GL account sections:
	/// prefix 2 with "-", base 4; custom list of field 12), MASTER.GLM
	/// (GLM_MASTER_ACCOUNT, GLM_MASTER_BASE_ACCOUNT), MASTER.JCM (JCM_MASTER_JOB,
	/// JCM_MASTER_COST_CODE), MASTER.PRM (PRM_MASTER_EMPLOYEE_PAY); the system folder
	/// tsPath://Accounting.Miscellaneous the text tables, the dictionaries and TS.FLD (the standard
	/// fields FLD_TS_FIELDS, FLD_TS_SECTIONS, FLD_TS_CUSTOM_LISTS); tsPath://Accounting.DefaultData the
	/// CreateFile template JCM.def.
	/// </summary>
	public static class ConstructionData
	{
		public const string Folder = "tsPath://TestData/Construction";

		/// <summary>
		/// Makes the system folders and the company anew.
		/// </summary>
		public static void Make()
		{
			string misc = PathRegistrar.ResolveUrl("tsPath://Accounting.Miscellaneous");
			string root = PathRegistrar.ResolveUrl(Folder);
			foreach (string folder in new string[] { misc, root })
			{
				if (Directory.Exists(folder)) Directory.Delete(folder, true);
				Directory.CreateDirectory(folder);
			}
			File.WriteAllText(Path.Combine(misc, "TS.NAM"), "GLM General Ledger MASTER\nJCM Jobs MASTER\nPRM Payroll MASTER\n");
			File.WriteAllText(Path.Combine(misc, "TS.APL"), "GL General Ledger BATCH_TOTALS UPDATES\nJC Job Cost\nPR Payroll\n");
			File.WriteAllText(Path.Combine(misc, "TS.DST"), "JC Y N Y A Y GL General Ledger\n");

			DataFolder df = new DataFolder(misc, CursorMode.Compatible, "", "");
			try
			{
				string[] sections = { "FLDCODE U2 Field code", "SECTION U2 Section", "CNDESC A20 Description", "CSTYPE U2", "CSLEN U2 Length",
					"CNPUNCT A1 Punctuation", "CNTDEC A1", "CNTRJ B Right justify", "CNTCAP B Capitals" };
				Dictionary(df, misc, "CTL", Definitions("CT", 'L', "TS",
					"Company Information", 1, new string[] { "CMPNAME A30 Company name", "CMPCITY A20 City", "CMPPHN P13 Phone" },
					"File Locations", 1, new string[] { "FILEABR A3 File type", "FILECOD U2", "ASKNAME B", "DATAPTH A60 Data path" },
					"Sections", 2, sections,
					"Interfaces", 2, new string[] { "SRCAPPL A2 Source", "DSTAPPL A2 Destination", "CRTENTR B", "UPDCTRL S2", "CTRLTOT B" },
					"Custom Lists", 2, new string[] { "FLDCOD U2 Field code", "LSTIDX U4", "LSTITEM A20 Item", "LSTDEF B Default" }));
				ArrayList glm = Definitions("GL", 'M', "General Ledger",
					"Account", 1, new string[] { "AACCT A7 Account", "ATITLE A30 Title" },
					"Base Account", 1, new string[] { "BSBASE A4 Base account", "BSTITLE A30 Title" });
				Change(glm, "AACCT", 9, 0, 7);
				Dictionary(df, misc, "GLM", glm);
				Dictionary(df, misc, "JCM", Definitions("JC", 'M', "Jobs",
					"Job", 1, new string[] { "JOB A10 Job", "JDESC A30 Description" },
					"Cost Code", 3, new string[] { "PJOB A10 Job", "PHASE A10 Cost code", "PEXTRA A4 Extra", "PDESC A30 Description" }));
				Dictionary(df, misc, "PRM", Definitions("PR", 'M', "Payroll",
					"Employee Pay", 2, new string[] { "EPEMPID A11 Employee", "EPPAYID A6 Pay", "EPLIMIT D2 Limit" }));
				Dictionary(df, misc, "FLD", Definitions("TS", 'D', "Fields",
					"Fields", 1, new string[] { "FIELD_NUMBER S4 Field code", "FIELD_DESCRIPTION A30 Description", "FIELD_LENGTH S4 Length" },
					"Sections", 2, sections,
					"Custom Lists", 2, new string[] { "FIELD_CODE S4 Field code", "LIST_INDEX U4", "LIST_ITEM A20 Item", "LIST_DEFAULT B Default" }));

				// The CreateFile template JCM.def: the store of a data file made from the dictionary.
				string defaults = PathRegistrar.ResolveUrl("tsPath://Accounting.DefaultData");
				if (Directory.Exists(defaults)) Directory.Delete(defaults, true);
				XioDataFile template = new XioDataFile(df);
				template.Create(Path.Combine(defaults, "JCM.JCM"), Path.Combine(misc, "JCM.dct"), 0, 0, 0, CursorMode.New);
				template.Close();
				File.Copy(Path.Combine(defaults, "PVData", "JCM_JCM", "JCM.dct"), Path.Combine(defaults, "JCM.def"));
			}
			finally
			{
				df.Close();
			}

			IDataConnection con = Open(misc);
			try
			{
				con.CreateFile("TS.FLD", Path.Combine(misc, "FLD.dct"), 0);
				Insert(con, "FLD_TS_FIELDS", "FIELD_NUMBER", 9, "FIELD_DESCRIPTION", "Account", "FIELD_LENGTH", 7);
				Insert(con, "FLD_TS_FIELDS", "FIELD_NUMBER", 12, "FIELD_DESCRIPTION", "Vendor", "FIELD_LENGTH", 10);
				Insert(con, "FLD_TS_CUSTOM_LISTS", "FIELD_CODE", 12, "LIST_INDEX", 1, "LIST_ITEM", "Supplier", "LIST_DEFAULT", true);
			}
			finally
			{
				con.Close();
			}

			con = Open(root);
			try
			{
				con.CreateFile("TS.CTL", Path.Combine(misc, "CTL.dct"), 0);
				con.CreateFile("MASTER.GLM", Path.Combine(misc, "GLM.dct"), 0);
				con.CreateFile("MASTER.JCM", Path.Combine(misc, "JCM.dct"), 0);
				con.CreateFile("MASTER.PRM", Path.Combine(misc, "PRM.dct"), 0);
				Insert(con, "CTL_TS_COMPANY_INFORMATION", "CMPNAME", "Construction Sample", "CMPCITY", "Springfield");
				Insert(con, "CTL_TS_SECTIONS", "FLDCODE", 9, "SECTION", 1, "CNDESC", "Division", "CSLEN", 2, "CNPUNCT", "-");
				Insert(con, "CTL_TS_SECTIONS", "FLDCODE", 9, "SECTION", 4, "CNDESC", "Base Account", "CSLEN", 4);
				Insert(con, "GLM_MASTER_ACCOUNT", "AACCT", "30-3001", "ATITLE", "Cash in bank");
				Insert(con, "GLM_MASTER_BASE_ACCOUNT", "BSBASE", "1001", "BSTITLE", "Cash");
				Insert(con, "JCM_MASTER_JOB", "JOB", "03-001", "JDESC", "NW Food Warehouse");
				Insert(con, "JCM_MASTER_COST_CODE", "PJOB", "03-002", "PHASE", "1-040", "PDESC", "Excavation");
				Insert(con, "JCM_MASTER_COST_CODE", "PJOB", "03-002", "PHASE", "2-810", "PEXTRA", "1", "PDESC", "Paving");
				Insert(con, "PRM_MASTER_EMPLOYEE_PAY", "EPEMPID", "100", "EPPAYID", "REG", "EPLIMIT", 500.0);
			}
			finally
			{
				con.Close();
			}
		}

		private static IDataConnection Open(string folder)
		{
			IDataConnection con = ConnectionFactory.CreateConnection("Estimating Database");
			con.DatabaseQualifier = folder;
			con.Open();
			return con;
		}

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

		private static void Dictionary(DataFolder df, string folder, string name, ArrayList defs)
		{
			XioDictionaryFile dct = new XioDictionaryFile(df);
			dct.Create(Path.Combine(folder, name + ".dct"), CursorMode.ReadWrite, defs.ToArray());
			dct.Close();
		}

		/// <summary>
		/// A file's FileDef, then per record (description, number of key fields, fields) a
		/// RecordDef and its FieldDefs. A field is "NAME TYPE Description", TYPE A&lt;length&gt;
		/// text, P&lt;length&gt; a phone number, S/U&lt;bytes&gt; a signed/unsigned whole number, D&lt;places&gt; a decimal
		/// number of 10 digits, B a check box.
		/// </summary>
		private static ArrayList Definitions(string app, char type, string description, params object[] records)
		{
			FileDef file = new FileDef();
			file.FileID = 1;
			file.AppAbbr = app;
			file.FileType = type;
			file.FileDescription = description;
			ArrayList defs = new ArrayList();
			defs.Add(null);
			for (int r = 0; r < records.Length; r += 3)
			{
				string[] fields = (string[])records[r + 2];
				RecordDef record = new RecordDef();
				record.FileID = 1;
				record.RecordID = r / 3 + 1;
				record.RecordDescription = (string)records[r];
				record.StartField = file.NumFields + 1;
				record.NumFields = fields.Length;
				record.NumKeyFields = (int)records[r + 1];
				defs.Add(record);
				foreach (string spec in fields)
				{
					string[] parts = spec.Split(new char[] { ' ' }, 3);
					char kind = parts[1][0];
					int size = parts[1].Length > 1 ? int.Parse(parts[1].Substring(1)) : 1;
					FieldDef field = new FieldDef();
					field.FileId = 1;
					field.FieldId = ++file.NumFields;
					field.FieldName = parts[0];
					field.FieldDescription = parts.Length > 2 ? parts[2] : parts[0];
					field.ClassType = 2;
					field.ClassNum = record.RecordID;
					field.PrimaryKeyField = field.FieldId < record.StartField + record.NumKeyFields;
					field.FieldType = kind == 'A' ? "X_ALPHA" : kind == 'P' ? "X_PHONE" : kind == 'B' ? "X_CHECKBOX" : "X_NUMERIC";
					field.FieldLength = kind == 'D' ? 10 : size;
					field.Bytes = kind == 'D' ? 8 : size;
					field.NumericSigned = kind != 'U';
					field.NumericDecimalPlaces = kind == 'D' ? size : 0;
					defs.Add(field);
				}
				file.NumRecords++;
			}
			defs[0] = file;
			return defs;
		}

		/// <summary>
		/// Makes a field a formatted one of the field code and section, shown in width characters.
		/// </summary>
		private static void Change(ArrayList defs, string name, int code, int section, int width)
		{
			for (int i = 0; i < defs.Count; i++)
			{
				if (defs[i] is FieldDef && ((FieldDef)defs[i]).FieldName == name)
				{
					FieldDef field = (FieldDef)defs[i];
					field.Formatted = true;
					field.CorrespondenceCode = code;
					field.SectionNumber = section;
					field.DefaultWidth = width;
					defs[i] = field;
				}
			}
		}
	}
}
