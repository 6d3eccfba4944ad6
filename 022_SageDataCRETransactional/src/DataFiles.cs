using System.Collections;
using System.Collections.Generic;

namespace Sage.Data.CRE.Transactional
{
	public sealed partial class XioDataFile
	{
		/// <summary>
		/// Makes the file from a dictionary (a name without a directory is looked for in the data
		/// folder) and opens it.
		/// </summary>
		public unsafe void Create(string filename, string dictname, int languageID, int fileCode, int transactionGroup, CursorMode mode)
		{
			Module.CheckStatus(Module.xio_create_file(this.DataFolder, filename, dictname, languageID, fileCode), 0, false, "Create", filename);
			Open(filename, transactionGroup, mode, true);
		}

		public unsafe void Open(string filename, int tranGroup, CursorMode mode, bool open_incompatible)
		{
			short fileNum;
			Module.CheckStatus(Module.xio_open_file(this.DataFolder, filename, (short)tranGroup, out fileNum), 0, false, "Open", filename);
			this.m_filename = filename;
			this.m_mode = mode;
			this.m_tgn = tranGroup;
			this.m_fileNum = fileNum;
			this.m_dict = new XioDictionary(m_df, fileNum);
			this.m_data = new FileData(m_df, fileNum, m_dict);
		}

		public unsafe int IsKeyActive(int keynumber, out bool result)
		{
			return Module.xio_is_key_active(this.DataFolder, (short)this.m_fileNum, (short)keynumber, out result);
		}

		/// <summary>
		/// Copies a template data file, with its dictionary, to a new file name.
		/// </summary>
		public void CopyDataFile(string source, string filename, bool overwrite)
		{
			Module.CheckStatus(Module.xio_copy_file(source, filename, overwrite), 0, false, "Copy", filename);
		}
	}

	public sealed partial class TsioDataFile
	{
		public void Create(string filename, string dictname, int languageID, int fileCode, int transactionGroup, CursorMode mode)
		{
			unsafe { Module.CheckShortStatus(Module.xio_create_file(null, filename, dictname, languageID, fileCode), 0, false, "Create", filename); }
			Open(filename, transactionGroup, mode, true);
		}

		public void Open(string filename, int tranGroup, CursorMode mode, bool open_incompatible)
		{
			short fileNum;
			Module.CheckShortStatus(Module.tsio_opn_file(filename, (short)tranGroup, out fileNum), 0, false, "Open", filename);
			this.m_filename = filename;
			this.m_mode = mode;
			this.m_tgn = tranGroup;
			this.m_fileNum = fileNum;
			this.m_dict = new TsioDictionary(fileNum);
			this.m_data = new FileData(null, fileNum, m_dict);
		}
	}

	public sealed partial class XioDictionaryFile
	{
		public unsafe void Open(string filename, CursorMode mode)
		{
			short fileNum;
			Module.CheckStatus(Module.xio_open_file(this.DataFolder, filename, 0, out fileNum), 0, false, "Open", filename);
			this.m_filename = filename;
			this.m_mode = mode;
			this.m_fileNum = fileNum;
			this.m_dict = new XioDictionary(m_df, fileNum);
		}

		/// <summary>
		/// Writes a new dictionary file from its definitions (FileDef, HeadDef, RecordDef, KeyDef,
		/// FieldDef, ItemAlpha, SecureDef and AuthDef structs, in any order) and opens it.
		/// </summary>
		public void Create(string filename, CursorMode mode, params object[] defs)
		{
			Dictionary<string, List<IDictionary<string, object>>> tables = new Dictionary<string, List<IDictionary<string, object>>>();
			foreach (object def in defs)
			{
				string table = def is ItemAlpha ? "ITEM_ALPHAS" : def.GetType().Name.Replace("Def", "_DEFS").ToUpper();
				if (!tables.ContainsKey(table))
					tables[table] = new List<IDictionary<string, object>>();
				tables[table].Add(DictionaryBase.Row(def));
			}
			foreach (KeyValuePair<string, List<IDictionary<string, object>>> t in tables)
				Module.CheckStatus(Module.xio_put_defs(filename, t.Key, t.Value), 0, false, "Create", filename);
			Open(filename, mode);
		}
	}

	public sealed partial class TsioDictionaryFile
	{
		public void Open(string filename, CursorMode mode)
		{
			short fileNum;
			Module.CheckShortStatus(Module.tsio_opn_file(filename, 0, out fileNum), 0, false, "Open", filename);
			this.m_filename = filename;
			this.m_mode = mode;
			this.m_fileNum = fileNum;
			this.m_dict = new TsioDictionary(fileNum);
		}
	}

	public sealed partial class TransactionGroup
	{
		/// <summary>
		/// Each group gets a number of its own from the engine; Close gives it back.
		/// </summary>
		public TransactionGroup()
		{
			this.m_number = Module.tsio_add_transaction_group();
		}
	}
}
