using System;
using System.Collections;
using System.IO;

namespace Sage.Data.CRE.Transactional
{
	/// <summary>
	/// Builds FileScanCursors whose file specs come from each row of a registered master table.
	/// Registered table names are compared without regard to case.
	/// </summary>
	internal class TableFileScanCursorFactory : ICursorFactory
	{
		private const String TableType = "TABLE_FILE_SCANNER";
		private IDataConnection _con;
		private Hashtable _scanners;

		public TableFileScanCursorFactory(IDataConnection con)
		{
			_con = con;
			_scanners = new Hashtable(CaseInsensitiveHashCodeProvider.Default, CaseInsensitiveComparer.Default);
		}
		public void Add(string tableName, string fileScanTableName, bool dataFiles)
		{
			Add(tableName, fileScanTableName, dataFiles, false);

		}
		public void Add(string tableName, string fileScanTableName, bool dataFiles, bool useXioDict)
		{
			// Hashtable.Add throws ArgumentException if the table name is already registered, in
			// any casing.
			_scanners.Add(tableName, new object[] { fileScanTableName, dataFiles , useXioDict });
		}

		private void AddDataFileSpecs(FileScanner scanner, IDataRecordBuffer buffer)
		{
			string filename = (string) buffer["FILENAME"];
			string extension = (string) buffer["EXTENSION"];
			string directory = (string) buffer["DIRECTORY"];
			object[] tag = (object[]) buffer["TAG"];
			// Reads the flag from the row's TAG column, not from the registration value that chose
			// this method.
			bool dataFiles = (bool) tag[1];
			object[] metaData =  new object[1] { buffer["FILE_ID"] };
			string scannerTableName = String.Format("{0}_{1}", filename, extension);
			// Files live under DIRECTORY\PVData\FILENAME_EXTENSION; for example, GL and DAT give
			// PVData\GL_DAT.
			string path = Path.Combine(Path.Combine(directory, "PVData"), scannerTableName);
			// Two specs match the H and R file series, each with three characters after the
			// letter, keyed by EXTENSION or FILENAME depending on the flag.
			string pattern = String.Format("{0}_H???.MKD", dataFiles ? extension : filename);
			scanner.AddSpecification(path, pattern, metaData);
			pattern = String.Format("{0}_R???.MKD",  dataFiles ? extension : filename);
			scanner.AddSpecification(path, pattern, metaData);
		}

		private void AddDictFileSpecs(FileScanner scanner, IDataRecordBuffer buffer, bool useXioDict)
		{
			string filename = (string) buffer["FILENAME"];
			string extension = (string) buffer["EXTENSION"];
			string directory = (string) buffer["DIRECTORY"];
			object[] tag = (object[]) buffer["TAG"];
			bool dataFiles = (bool) tag[1];
			// Data-file rows always use XioDictionaryFile. Otherwise TsioDictionaryFile is used
			// unless useXioDict is set.
			bool useTsioDict = dataFiles ? false : !useXioDict;
			Type typeTable = useTsioDict ? typeof(TsioDictionaryFile) : typeof(XioDictionaryFile);
			object[] metaData =  new object[3] { typeTable, false , buffer["FILE_ID"] };
			string scannerTableName = String.Format("{0}_{1}", filename, extension);
			string path = Path.Combine(Path.Combine(directory, "PVData"), scannerTableName);
			string pattern = String.Format("{0}.dct", dataFiles ? extension : filename);
			scanner.AddSpecification(path, pattern, metaData);
		}

		#region ICursorFactory Members

		/// <summary>
		/// This should never be called.  The CursorFactory
		/// is only needed to setup the directories and file mask.
		/// </summary>
		public TableSchemaInfo[] GetTables()
		{
			TableSchemaInfo[] info = new TableSchemaInfo[_scanners.Count];
			int index = 0;
			foreach (String tableName in _scanners.Keys)
			{
				info[index].TableName = tableName;
				info[index].TableType = TableFileScanCursorFactory.TableType;
				index++;
			}
			return info;
		}

		/// <summary>
		/// The main function that creates a cursor.
		/// This cursor gets added to a join cursor by the JoinCursorFactory.
		/// </summary>
		/// <param name="tableName">The name of the table to create the cursor for.</param>
		/// <param name="tableType">The type of Table.</param>
		/// <param name="mode">The type of cursor mode.</param>
		/// <param name="open_incompatible">Allow an update cursor to be opened while another is open.</param>
		/// <returns>A created cursor.</returns>
		public IDataCursor CursorFactory(string tableName, string tableType, CursorMode mode, 
			bool open_incompatible)
		{
			// If this is true, then this create a file scanner cursor
			if (tableType.CompareTo(TableFileScanCursorFactory.TableType) != 0) {
				return null;
			}
			object[] ftdArray = (object[]) _scanners[tableName];
			if (ftdArray == null) {
				return null;
			}
			string sTableName = (string) ftdArray[0];
			bool dataFiles = (bool) ftdArray[1];
			bool useXioDict = (bool) ftdArray[2];
			// Create a cursor of the master list
			IDataCursor masterCursor = _con.CreateCursor(sTableName, mode, open_incompatible);
			try {
				IDataRecordBuffer buffer = masterCursor.RecordBuffer;
				FileScanner scanner = new FileScanner();
				// An empty master table still yields a cursor, with a scanner that has no
				// specifications.
				if (masterCursor.FetchFirst()) {
					do {
						if (dataFiles) {
							AddDataFileSpecs(scanner, buffer);
						}
						else {
							AddDictFileSpecs(scanner, buffer, useXioDict);
						}
					} while (masterCursor.FetchNext());
				}
				return new FileScanCursor(_con, scanner);
			}
			finally {
				// The master cursor is always closed, even if a row cast throws; the returned
				// cursor relies only on the collected specs.
				masterCursor.Close();
			}
		}

		/// <summary>
		/// Called before this cursor is garbage collected.
		/// </summary>
		public void Close()
		{
			_con = null;
			_scanners = null;
		}

		#endregion
	}
}
