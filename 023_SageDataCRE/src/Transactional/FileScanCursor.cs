/*
 * Presents the result of one file scan as a cursor that can move forward and backward, with one
 * row per matched file. The constructor runs the scanner once and keeps the array, so later
 * changes on disk are not seen. Each Fetch method moves a row index, and GetRowBuffer rebuilds a
 * FileScanBuffer from the file at that index and hands it to the base buffer. The cursor itself
 * also serves as the record buffer and the index schema. The fetch methods, RecordCount, Index and
 * IndexSchema first require an open cursor.
 */
using System;
using System.IO;

namespace Sage.Data.CRE.Transactional
{
	internal class FileScanCursor : DataBuffer, IDataCursor
	{
		private IDataConnection _con;
		private CursorState _state;
		// current file index
		int _curRowIndex;
		FileScanInfo[] _files;

		public FileScanCursor(IDataConnection con, FileScanner scanner) : base(typeof (FileScanCursor.FileScanBuffer))
		{
			_con = con;
			_state = CursorState.Open;
			// -1 means before the first row, so the first FetchNext lands on index 0.
			_curRowIndex = -1;
			// we perform the file scan at the constructor
			_files = scanner.Scan();
		}

		private bool ValidRowIndex()
		{
			int count = _files.Length;
			if ((_curRowIndex > -1) && (_curRowIndex < count))
			{
				return true;
			}
			else
			{
				// Clamps only values past count or below -1: with 3 files, index 4 becomes 3, so a
				// FetchPrevious after running off the end returns the last row, index 2, without
				// needing several steps back.
				if (_curRowIndex > count) _curRowIndex = count;
				else if (_curRowIndex < -1) _curRowIndex = -1;
			}
			return false;
		}

		private bool GetRowBuffer()
		{
			if (ValidRowIndex())
			{
				string fullname = _files[_curRowIndex].File;
				string name = Path.GetFileName(fullname);
				string ext = Path.GetExtension(fullname);
				FileScanBuffer buffer;
				// FILE_ID is the 1-based row position, which FetchEQ turns back into an index.
				buffer.FileID = _curRowIndex+1;
				buffer.FullName = fullname;
				buffer.Directory = Path.GetDirectoryName(fullname);
				// For "ACCT.DAT" the extension ".DAT" is cut at its last occurrence, leaving
				// "ACCT", and Extension becomes "DAT".
				buffer.FileName = name.Remove(name.LastIndexOf(ext), ext.Length);
				buffer.Extension = ext.TrimStart('.');
				buffer.Tag = _files[_curRowIndex].Tag;
				InternalBufferObject = buffer;
				return true;
			}
			return false;
		}

		#region IDataCursor Members

		public IDataConnection Connection
		{
			get
			{
				return _con;
			}
		}

		public IDataRecordBuffer RecordBuffer
		{
			get
			{
				return this;
			}
		}

		public IDataIndexSchema IndexSchema
		{
			get
			{
				Validations.OpenCursorState(_state);
				return this;
			}
		}

		public CursorState State
		{
			get
			{
				return _state;
			}
		}

		public int RecordCount
		{
			get
			{
				Validations.OpenCursorState(_state);
				return _files.Length;
			}
		}

		public int Index
		{
			get 
			{
				Validations.OpenCursorState(_state);
				return GetIndexNumByOrdinal(0); 
			}
			set 
			{ 
				Validations.OpenCursorState(_state);
				GetIndexName(value);
			}
		}

		public void Close()
		{
			if (_state == CursorState.Open)
			{
				_state = CursorState.Closed;
				// The state changes before Closed is raised, so the event fires only on the first
				// Close or Dispose.
				_files = null;
				if (Closed != null) Closed(this, EventArgs.Empty);
			}
		}

		public event EventHandler Closed;

		public bool FetchNext()
		{
			Validations.OpenCursorState(_state);
			_curRowIndex++;
			return GetRowBuffer();
		}

		public bool FetchPrevious()
		{
			Validations.OpenCursorState(_state);
			_curRowIndex--;
			return GetRowBuffer();
		}

		public bool FetchCurrent()
		{
			Validations.OpenCursorState(_state);
			return GetRowBuffer();
		}

		public bool FetchFirst()
		{
			Validations.OpenCursorState(_state);
			_curRowIndex = 0;
			return GetRowBuffer();
		}

		public bool FetchLast()
		{
			Validations.OpenCursorState(_state);
			_curRowIndex = _files.Length-1;
			return GetRowBuffer();
		}

		/// <summary>
		/// Refetches the record identified by the FILE_ID field of the buffer.
		/// </summary>
		/// <returns>True if a record was retrieved, false if no more are available.</returns>
		public bool FetchEQ()
		{
			Validations.OpenCursorState(_state);
			// Reads the FILE_ID the caller put in the buffer; a value of 0 or one past the row
			// count yields false through ValidRowIndex.
			_curRowIndex = (int)this["FILE_ID"] - 1;
			return GetRowBuffer();
		}

		#endregion

		#region IDisposable Members

		public void Dispose()
		{
			this.Close();
		}

		#endregion

		#region FileScanBuffer definition

		private struct FileScanBuffer
		{
			//
			// Virtual Fields
			//
			[Field("FILE_ID", 1, Key=true)]
			public int FileID;

			[Field("FULLNAME", 2)]
			public string FullName;

			[Field("DIRECTORY", 3)]
			public string Directory;

			[Field("FILENAME", 4)]
			public string FileName;

			[Field("EXTENSION", 5)]
			public string Extension;

			[Field("TAG", 6, Internal=true)]
			public object[] Tag;
		}

		#endregion
	}
}
