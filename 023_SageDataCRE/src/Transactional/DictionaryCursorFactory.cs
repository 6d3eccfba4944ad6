using System;
using System.Collections;

namespace Sage.Data.CRE.Transactional
{
	/// <summary>
	/// Serves the dictionary tables &lt;suffix&gt;_DCT_FILE_DEFS, HEAD_DEFS, RECORD_DEFS, KEY_DEFS,
	/// FIELD_DEFS, ITEM_ALPHAS and AUTH_DEFS of the files listed in a file-scan table, one row set
	/// per file.
	/// </summary>
	internal class DictionaryCursorFactory : ICursorFactory
	{
		private const string TableType = "DICTIONARY";

		private IDataConnection _con;
		private IVirtualDataFolder _df;
		private Hashtable _tables;

		public DictionaryCursorFactory(IDataConnection con, IVirtualDataFolder df)
		{
			_con = con;
			_df = df;
			_tables = new Hashtable(CaseInsensitiveHashCodeProvider.Default, CaseInsensitiveComparer.Default);
		}

		/// <summary>
		/// fileManagerType is an IFileManager made with (IDataConnection, IVirtualDataFolder, the
		/// file-scan table name).
		/// </summary>
		public void Add(string suffix, string fileScanTable, Type fileManagerType)
		{
			foreach (string kind in DictionaryDefCursor.Kinds)
			{
				_tables.Add(string.Format("{0}_DCT_{1}", suffix, kind), new object[] { kind, fileScanTable, fileManagerType });
			}
			_tables.Add(string.Format("{0}_DCT_AUTH_DEFS", suffix), new object[] { null, fileScanTable, fileManagerType });
		}

		#region ICursorFactory Members

		public TableSchemaInfo[] GetTables()
		{
			TableSchemaInfo[] info = new TableSchemaInfo[_tables.Count];
			int ord = 0;
			foreach (string tableName in _tables.Keys)
			{
				info[ord++] = new TableSchemaInfo(tableName, TableType);
			}
			return info;
		}

		public IDataCursor CursorFactory(string tableName, string tableType, CursorMode mode, bool open_incompatible)
		{
			if (tableType != TableType) return null;
			object[] entry = (object[])_tables[tableName];
			if (entry == null) return null;
			IFileManager mgr = (IFileManager)Activator.CreateInstance((Type)entry[2], new object[] { _con, _df, entry[1] });
			if (entry[0] == null) return new AuthDefCursor(_con, mgr);
			return new DictionaryDefCursor(_con, mgr, (string)entry[0]);
		}

		public void Close()
		{
			_tables = null;
			_con = null;
		}

		#endregion
	}
}
