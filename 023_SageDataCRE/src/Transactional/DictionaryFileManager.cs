using System;
using System.Collections;

namespace Sage.Data.CRE.Transactional
{
	/// <summary>
	/// Walks a file-scan table and opens the dictionary of each file on first use, as the class
	/// named in TAG[0] of its row (a data or dictionary file class taking the data folder).
	/// </summary>
	internal class DictionaryFileManager : IFileManager
	{
		private IVirtualDataFolder _df;
		private IDataCursor _files;
		/// <summary>
		/// Open files by FILE_ID, closed with the manager.
		/// </summary>
		private Hashtable _open = new Hashtable();

		public DictionaryFileManager(IDataConnection con, IVirtualDataFolder df, string fileScanTable)
		{
			_df = df;
			_files = con.CreateCursor(fileScanTable);
		}

		#region IFileManager Members

		public IDataCursor Files
		{
			get { return _files; }
		}

		public IDataRecordBuffer FileBuffer
		{
			get { return _files.RecordBuffer; }
		}

		public IVirtualDictionary Dictionary
		{
			get
			{
				object id = _files.RecordBuffer["FILE_ID"];
				IVirtualDictionaryFile file = (IVirtualDictionaryFile)_open[id];
				if (file == null)
				{
					object[] tag = (object[])_files.RecordBuffer["TAG"];
					file = (IVirtualDictionaryFile)Activator.CreateInstance((Type)tag[0], new object[] { _df });
					file.Open((string)_files.RecordBuffer["FULLNAME"], CursorMode.ReadOnly);
					_open[id] = file;
				}
				return file.Dictionary;
			}
		}

		public void Close()
		{
			foreach (IVirtualDictionaryFile file in _open.Values)
			{
				file.Close();
			}
			_open.Clear();
			_files.Close();
		}

		#endregion
	}
}
