/*
 * Builds the sample company from scratch. It wipes and recreates the system and company folders,
 * writes the text tables and each dictionary, prepares the CreateFile template, then opens
 * connections to create the data files and insert the rows the tests check. The dictionaries must
 * be written before the connections run CreateFile against them, and the DataFolder used to write
 * them is closed before either connection opens. Field specs give the name, a type with its length
 * and an optional description; in "ATITLE A30 Title" the length is the 30-character limit the
 * validation test checks.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Sage.Configuration;
using Sage.Data.CRE;
using Sage.Data.CRE.Transactional;
using static Sage.Data.CRE.DataFiles;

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
		/// <summary>
		/// Tests resolve this through PathRegistrar to the on-disk company folder.
		/// </summary>
		public const string Folder = "tsPath://TestData/Construction";

		/// <summary>
		/// Makes the system folders and the company anew.
		/// </summary>
		public static void Make()
		{
			string misc = PathRegistrar.ResolveUrl("tsPath://Accounting.Miscellaneous");
			string root = PathRegistrar.ResolveUrl(Folder);
			// Deleting first means files and rows from an earlier run never accumulate.
			foreach (string folder in new string[] { misc, root })
			{
				if (Directory.Exists(folder)) Directory.Delete(folder, true);
				Directory.CreateDirectory(folder);
			}
			// The text tables are plain files written directly, not through the data engine.
			File.WriteAllText(Path.Combine(misc, "TS.NAM"), "GLM General Ledger MASTER\nJCM Jobs MASTER\nPRM Payroll MASTER\n");
			File.WriteAllText(Path.Combine(misc, "TS.APL"), "GL General Ledger BATCH_TOTALS UPDATES\nJC Job Cost\nPR Payroll\n");
			File.WriteAllText(Path.Combine(misc, "TS.DST"), "JC Y N Y A Y GL General Ledger\n");

			DataFolder df = new DataFolder(misc, CursorMode.Compatible, "", "");
			try
			{
				// Shared by the CTL and FLD dictionaries, so both carry the same Sections layout.
				string[] sections = { "FLDCODE U2 Field code", "SECTION U2 Section", "CNDESC A20 Description", "CSTYPE U2", "CSLEN U2 Length",
					"CNPUNCT A1 Punctuation", "CNTDEC A1", "CNTRJ B Right justify", "CNTCAP B Capitals" };
				Dictionary(df, Path.Combine(misc, "CTL.dct"), Definitions("CT", 'L', "TS",
					"Company Information", 1, new string[] { "CMPNAME A30 Company name", "CMPCITY A20 City", "CMPPHN P13 Phone" },
					"File Locations", 1, new string[] { "FILEABR A3 File type", "FILECOD U2", "ASKNAME B", "DATAPTH A60 Data path" },
					"Sections", 2, sections,
					"Interfaces", 2, new string[] { "SRCAPPL A2 Source", "DSTAPPL A2 Destination", "CRTENTR B", "UPDCTRL S2", "CTRLTOT B" },
					"Custom Lists", 2, new string[] { "FLDCOD U2 Field code", "LSTIDX U4", "LSTITEM A20 Item", "LSTDEF B Default" }));
				List<object> glm = Definitions("GL", 'M', "General Ledger",
					"Account", 1, new string[] { "AACCT A7 Account", "ATITLE A30 Title" },
					"Base Account", 1, new string[] { "BSBASE A4 Base account", "BSTITLE A30 Title" });
				// Marks AACCT as formatted with correspondence code 9. This matches the FLDCODE 9
				// of the section rows and field 9 in TS.FLD, which lets the formatting service
				// turn 313002 into 31-3002.
				Change(glm, "AACCT", delegate(ref FieldDef f) { f.Formatted = true; f.CorrespondenceCode = 9; f.SectionNumber = 0; f.DefaultWidth = 7; });
				Dictionary(df, Path.Combine(misc, "GLM.dct"), glm);
				Dictionary(df, Path.Combine(misc, "JCM.dct"), Definitions("JC", 'M', "Jobs",
					"Job", 1, new string[] { "JOB A10 Job", "JDESC A30 Description" },
					"Cost Code", 3, new string[] { "PJOB A10 Job", "PHASE A10 Cost code", "PEXTRA A4 Extra", "PDESC A30 Description" }));
				Dictionary(df, Path.Combine(misc, "PRM.dct"), Definitions("PR", 'M', "Payroll",
					"Employee Pay", 2, new string[] { "EPEMPID A11 Employee", "EPPAYID A6 Pay", "EPLIMIT D2 Limit" }));
				Dictionary(df, Path.Combine(misc, "FLD.dct"), Definitions("TS", 'D', "Fields",
					"Fields", 1, new string[] { "FIELD_NUMBER S4 Field code", "FIELD_DESCRIPTION A30 Description", "FIELD_LENGTH S4 Length" },
					"Sections", 2, sections,
					"Custom Lists", 2, new string[] { "FIELD_CODE S4 Field code", "LIST_INDEX U4", "LIST_ITEM A20 Item", "LIST_DEFAULT B Default" }));

				// The CreateFile template JCM.def: the store of a data file made from the dictionary.
				string defaults = PathRegistrar.ResolveUrl("tsPath://Accounting.DefaultData");
				// Removed first so that Create starts from an empty folder.
				if (Directory.Exists(defaults)) Directory.Delete(defaults, true);
				XioDataFile template = new XioDataFile(df);
				template.Create(Path.Combine(defaults, "JCM.JCM"), Path.Combine(misc, "JCM.dct"), 0, 0, 0, CursorMode.New);
				template.Close();
				// The dictionary the store writes beside the template data file is copied out as
				// JCM.def.
				File.Copy(Path.Combine(defaults, "PVData", "JCM_JCM", "JCM.dct"), Path.Combine(defaults, "JCM.def"));
			}
			finally
			{
				// Closed in finally so that a failure while writing dictionaries does not leave
				// the folder open.
				df.Close();
			}

			IDataConnection con = Open(misc);
			try
			{
				// TS.FLD holds the system's standard fields: Account (9, length 7) and Vendor (12,
				// length 10), with Supplier as the default item of field 12's custom list.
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
				// Each data file takes its dictionary from the system folder, so the dictionaries
				// above must already exist.
				con.CreateFile("TS.CTL", Path.Combine(misc, "CTL.dct"), 0);
				con.CreateFile("MASTER.GLM", Path.Combine(misc, "GLM.dct"), 0);
				con.CreateFile("MASTER.JCM", Path.Combine(misc, "JCM.dct"), 0);
				con.CreateFile("MASTER.PRM", Path.Combine(misc, "PRM.dct"), 0);
				Insert(con, "CTL_TS_COMPANY_INFORMATION", "CMPNAME", "Construction Sample", "CMPCITY", "Springfield");
				// Field 9 has two sections: section 1 with length 2 and "-" as punctuation, and
				// section 4 with length 4. Together they format 313002 as 31-3002.
				Insert(con, "CTL_TS_SECTIONS", "FLDCODE", 9, "SECTION", 1, "CNDESC", "Division", "CSLEN", 2, "CNPUNCT", "-");
				Insert(con, "CTL_TS_SECTIONS", "FLDCODE", 9, "SECTION", 4, "CNDESC", "Base Account", "CSLEN", 4);
				// The single account whose title the validation and change-log tests start from.
				Insert(con, "GLM_MASTER_ACCOUNT", "AACCT", "30-3001", "ATITLE", "Cash in bank");
				Insert(con, "GLM_MASTER_BASE_ACCOUNT", "BSBASE", "1001", "BSTITLE", "Cash");
				Insert(con, "JCM_MASTER_JOB", "JOB", "03-001", "JDESC", "NW Food Warehouse");
				Insert(con, "JCM_MASTER_COST_CODE", "PJOB", "03-002", "PHASE", "1-040", "PDESC", "Excavation");
				Insert(con, "JCM_MASTER_COST_CODE", "PJOB", "03-002", "PHASE", "2-810", "PEXTRA", "1", "PDESC", "Paving");
				// Employee 100 with a limit of 500.0, the existing key that the unique-ID test
				// collides with.
				Insert(con, "PRM_MASTER_EMPLOYEE_PAY", "EPEMPID", "100", "EPPAYID", "REG", "EPLIMIT", 500.0);
			}
			finally
			{
				con.Close();
			}
		}
	}
}
