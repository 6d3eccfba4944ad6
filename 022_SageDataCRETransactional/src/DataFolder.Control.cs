using System;
using System.Collections;
using System.Data;
using System.IO;
using System.Text.RegularExpressions;

namespace Sage.Data.CRE.Transactional
{
	/// <summary>
	/// The data folder's handle in the engine and the control tables it serves from the control
	/// file TS.CTL of the folder: each table holds the rows of the control record type of that
	/// description (e.g. "File Locations"), keyed by the record's key fields. A folder with no
	/// control file serves empty tables.
	/// </summary>
	public sealed partial class DataFolder
	{
		private Hashtable m_tables = new Hashtable();

		public DataFolder(string folder, CursorMode mode, string uid, string pwd)
		{
			this.m_folder = folder;
			this.m_exclusive = (mode & CursorMode.DenyAll) != 0;
			Module.CheckStatus(Module.xio_open_folder(folder, out this.m_handle), 0, false, "Open", folder);
		}

		/// <summary>
		/// Closes the files still open in the folder and the handle.
		/// </summary>
		public unsafe void Close()
		{
			if (this.m_handle != IntPtr.Zero)
			{
				Module.xio_close_folder(this.m_handle.ToPointer());
				this.m_handle = IntPtr.Zero;
			}
		}

		/// <summary>
		/// Reads the control file again on the next table request.
		/// </summary>
		public void Refresh()
		{
			m_tables.Clear();
		}

		public DataTable General(string tableName) { return Control(tableName, "COMPANY_INFORMATION"); }
		public DataTable Sections(string tableName) { return Control(tableName, "SECTIONS"); }
		public DataTable Interfaces(string tableName) { return Control(tableName, "INTERFACES"); }
		public DataTable AltKeys(string tableName) { return Control(tableName, "ALT_KEYS"); }
		public DataTable CustomLists(string tableName) { return Control(tableName, "CUSTOM_LISTS"); }

		/// <summary>
		/// The file locations as FILE_ABBR (key) and DATA_PATH, from the FILEABR and DATAPTH
		/// fields.
		/// </summary>
		public DataTable Files(string tableName)
		{
			DataTable table = Control(tableName, "FILE_LOCATIONS");
			if (!table.Columns.Contains("FILEABR"))
			{
				table.Columns.Add("FILEABR", typeof(string));
				table.Columns.Add("DATAPTH", typeof(string));
				table.PrimaryKey = new DataColumn[] { table.Columns["FILEABR"] };
			}
			table.Columns["FILEABR"].ColumnName = "FILE_ABBR";
			table.Columns["DATAPTH"].ColumnName = "DATA_PATH";
			return table;
		}

		private DataTable Control(string tableName, string recordType)
		{
			if (!m_tables.ContainsKey(recordType))
				m_tables[recordType] = ReadControl(recordType);
			DataTable table = ((DataTable)m_tables[recordType]).Copy();
			table.TableName = tableName;
			return table;
		}

		private DataTable ReadControl(string recordType)
		{
			DataTable table = new DataTable();
			string ctl = Path.Combine(m_folder, "TS.CTL");
			if (!File.Exists(ctl))
				return table;
			XioDataFile file = new XioDataFile(this);
			file.Open(ctl, 0, CursorMode.ReadOnly, true);
			try
			{
				IVirtualDictionary dict = file.Dictionary;
				for (int r = 1; r <= dict.GetFileDef().NumRecords; r++)
				{
					RecordDef rd = dict.GetRecordDef(r);
					if (Regex.Replace(rd.RecordDescription.Trim().ToUpper(), "[^A-Z0-9]+", "_") != recordType)
						continue;
					DataColumn[] key = new DataColumn[rd.NumKeyFields];
					for (int i = 0; i < rd.NumFields; i++)
					{
						DataColumn column = table.Columns.Add(dict.GetFieldName(rd.StartField + i), dict.GetFieldType(rd.StartField + i));
						if (i < key.Length)
							key[i] = column;
					}
					table.PrimaryKey = key;
					IVirtualRecord rec = file.Data.GetRecord(r);
					for (bool more = rec.FetchFirst(0, false); more; more = rec.FetchNext(0, false))
					{
						DataRow row = table.NewRow();
						for (int i = 0; i < rd.NumFields; i++)
							row[i] = rec.GetField(rd.StartField + i);
						table.Rows.Add(row);
					}
				}
			}
			finally
			{
				file.Close();
			}
			return table;
		}

		/// <summary>
		/// The gateway file of a file type's file (named with or without the type as extension): in
		/// the type's data path, else in the folder.
		/// </summary>
		private string Gateway(string abbr, string filename)
		{
			DataRow row = Files("").Rows.Find(abbr);
			string path = row == null || (string)row["DATA_PATH"] == "" ? m_folder : (string)row["DATA_PATH"];
			return Path.Combine(path, Path.HasExtension(filename) ? filename : String.Format("{0}.{1}", filename, abbr));
		}

		public void ActivateKey(string abbr, string filename, int keyNumber, bool activate)
		{
			XioDataFile file = new XioDataFile(this);
			file.Open(Gateway(abbr, filename), 0, CursorMode.ReadWrite, true);
			try
			{
				Module.CheckStatus(file.ActivateKey(keyNumber, activate), 0, true, "ActivateKey", filename);
			}
			finally
			{
				file.Close();
			}
		}

		public bool IsKeyActive(string abbr, string filename, int keyNumber)
		{
			bool active;
			XioDataFile file = new XioDataFile(this);
			file.Open(Gateway(abbr, filename), 0, CursorMode.ReadOnly, true);
			try
			{
				Module.CheckStatus(file.IsKeyActive(keyNumber, out active), 0, true, "IsKeyActive", filename);
			}
			finally
			{
				file.Close();
			}
			return active;
		}

		/// <summary>
		/// The dictionary's own description.
		/// </summary>
		public string StandardDescription(string desc)
		{
			return desc;
		}

		/// <summary>
		/// A "%code.section" description becomes the section's description (CNDESC) in the
		/// control file; any other stays.
		/// </summary>
		public string CustomDescription(string desc)
		{
			Match m = Regex.Match(desc, @"^%(\d+)\.(\d+)$");
			if (!m.Success)
				return desc;
			DataRow[] rows = Sections("").Select(String.Format("FLDCODE = {0} AND SECTION = {1}", m.Groups[1].Value, m.Groups[2].Value));
			return rows.Length == 0 ? desc : Convert.ToString(rows[0]["CNDESC"]);
		}
	}
}
