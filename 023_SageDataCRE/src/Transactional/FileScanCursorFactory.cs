/*
 * Maps table names, without regard to case, to FileScanner objects, and opens a fresh
 * FileScanCursor, with a new scan, for each request of the FILE_SCANNER table type.
 */
using System.Collections;

namespace Sage.Data.CRE.Transactional
{
	internal class FileScanCursorFactory : ICursorFactory
	{
		private const string TableType = "FILE_SCANNER";

		private IDataConnection _con;
		private Hashtable _scanners;

		public FileScanCursorFactory(IDataConnection con)
		{
			_con = con;
			_scanners = new Hashtable(CaseInsensitiveHashCodeProvider.Default, CaseInsensitiveComparer.Default);
		}

		public void Add(string tableName, FileScanner scanner)
		{
			// Hashtable.Add throws if the name, in any case, is already registered.
			_scanners.Add(tableName, scanner);
		}

		#region ICursorFactory Members

		public TableSchemaInfo[] GetTables()
		{
			TableSchemaInfo[] info = new TableSchemaInfo[_scanners.Count];
			int ord = 0;
			foreach (string tablename in _scanners.Keys)
			{
				info[ord].TableName = tablename;
				info[ord].TableType = TableType;
				ord++;
			}
			return info;
		}

		public IDataCursor CursorFactory(string tableName, string tableType, CursorMode mode, bool open_incompatible)
		{
			// Other table types or unknown names give null rather than an error.
			if (tableType != TableType) return null;
			FileScanner scanner = _scanners[tableName] as FileScanner;
			if (scanner == null) return null;
			return new FileScanCursor(_con, scanner);
		}

		public void Close()
		{
			_scanners = null;
			_con = null;
		}

		#endregion
	}
}
