using Sage.Configuration;

namespace Sage.Data.CRE.Transactional
{
	/// <summary>
	/// The system tables, in the accounting miscellaneous folder whatever the qualifier: the text
	/// files NAM_TS_FILE_TYPES, APL_TS_APPLICATIONS and DST_TS_INTERFACES, the SYSTEM_DCT_* tables
	/// of the dictionaries (*.dct) there, and the tables of its *.FLD data files (FLD_TS_SECTIONS,
	/// FLD_STANDARD_FIELDS, ...).
	/// </summary>
	internal class SystemConnection : FolderConnection
	{
		private const string MiscellaneousFolder = "tsPath://Accounting.Miscellaneous";
		private const string TableName_DictFileScan_Data = "ZZ_DICT_FILE_SCAN_DATA";

		protected override string Root
		{
			get { return PathRegistrar.ResolveUrl(MiscellaneousFolder); }
		}

		protected override void AddFiles(FileScanner scan, object[] tag)
		{
			scan.AddSpecification(Root, "*.FLD", tag);
		}

		protected override void AddTables(DatabaseManager db, IVirtualDataFolder df)
		{
			TextFileCursorFactory text = new TextFileCursorFactory(this);
			text.Add(new NamFile());
			text.Add(new AplFile());
			text.Add(new DstFile());
			db.AddFactory(text);

			FileScanner scan = new FileScanner();
			scan.AddSpecification(Root, "*.dct", new object[] { typeof(TsioDictionaryFile), false });
			FileScanCursorFactory files = new FileScanCursorFactory(this);
			files.Add(TableName_DictFileScan_Data, scan);
			db.AddFactory(files);

			DictionaryCursorFactory dct = new DictionaryCursorFactory(this, df);
			dct.Add("SYSTEM", TableName_DictFileScan_Data, typeof(DictionaryFileManager));
			db.AddFactory(dct);

			base.AddTables(db, df);
		}
	}
}
