using System.Collections;

namespace Sage.Data.CRE.Transactional
{
	/// <summary>
	/// Serves one table per data file and record type, named by TableNameServices.GetTableName
	/// from the file's path and the record description (e.g. TS.CTL, "Sections" gives
	/// CTL_TS_SECTIONS). The files and records come from the &lt;suffix&gt;_DCT_FILE_DEFS and
	/// RECORD_DEFS tables of the connection; each file is opened once per mode.
	/// </summary>
	internal class IOCursorFactory : ICursorFactory
	{
		private const string TableType = "IO_RECORD";

		private IDataConnection _con;
		private IVirtualDataFolder _df;
		private ArrayList _suffixes = new ArrayList();
		/// <summary>
		/// Table name to { data file path, record number }, built on first use.
		/// </summary>
		private Hashtable _tables;
		private Hashtable _files = new Hashtable();

		public IOCursorFactory(IDataConnection con, IVirtualDataFolder df)
		{
			_con = con;
			_df = df;
		}

		public void Add(string suffix)
		{
			_suffixes.Add(suffix);
		}

		private Hashtable Tables
		{
			get
			{
				if (_tables != null) return _tables;
				_tables = new Hashtable(CaseInsensitiveHashCodeProvider.Default, CaseInsensitiveComparer.Default);
				foreach (string suffix in _suffixes)
				{
					Hashtable paths = new Hashtable();
					using (IDataCursor files = _con.CreateCursor(suffix + "_DCT_FILE_DEFS"))
					{
						for (bool more = files.FetchFirst(); more; more = files.FetchNext())
						{
							paths[files.RecordBuffer["FILE_ID"]] = files.RecordBuffer["FILENAME"];
						}
					}
					using (IDataCursor records = _con.CreateCursor(suffix + "_DCT_RECORD_DEFS"))
					{
						for (bool more = records.FetchFirst(); more; more = records.FetchNext())
						{
							string path = (string)paths[records.RecordBuffer["FILE_ID"]];
							string name = TableNameServices.GetTableName(path, (string)records.RecordBuffer["RECORD_DESCRIPTION"]);
							if (!_tables.Contains(name))
							{
								_tables.Add(name, new object[] { path, records.RecordBuffer["RECORD_ID"] });
							}
						}
					}
				}
				return _tables;
			}
		}

		#region ICursorFactory Members

		public TableSchemaInfo[] GetTables()
		{
			TableSchemaInfo[] info = new TableSchemaInfo[Tables.Count];
			int ord = 0;
			foreach (string tableName in Tables.Keys)
			{
				info[ord++] = new TableSchemaInfo(tableName, TableType);
			}
			return info;
		}

		public IDataCursor CursorFactory(string tableName, string tableType, CursorMode mode, bool open_incompatible)
		{
			if (tableType != TableType) return null;
			object[] entry = (object[])Tables[tableName];
			if (entry == null) return null;
			string key = string.Format("{0}|{1}", entry[0], mode);
			XioDataFile file = (XioDataFile)_files[key];
			if (file == null)
			{
				file = new XioDataFile(_df);
				file.Open((string)entry[0], _con.TransactionGroup, mode, open_incompatible);
				_files[key] = file;
			}
			return new IORecordCursor(_con, file.Data.GetRecord((int)entry[1]));
		}

		public void Close()
		{
			foreach (XioDataFile file in _files.Values)
			{
				file.Close();
			}
			_files.Clear();
			_tables = null;
		}

		#endregion
	}
}
