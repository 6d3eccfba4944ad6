using System;
using System.IO;

namespace Sage.Data.File
{
	/// <summary>Holds an exclusive lock on a file while its stream is open.</summary>
	public class FileLock : IDisposable
	{
		private string _name;
		private FileStream _stream;
		
		public FileLock(string name) 
		{
			_name = name;
			_stream = null;
		}
		
		/// <summary>Locks the file by opening an exlusive access stream.</summary>
		/// <returns>true if successful, false if otherwise.</returns>
		public bool Lock()
		{
			// Locking again while locked succeeds without opening a second stream.
			if (_stream != null)
				return true;

			try
			{
				// FileShare.None fails when the file is open anywhere else, so a false result also
				// means the file is in use or missing.
				_stream = new FileStream(_name,FileMode.Open,FileAccess.Read,FileShare.None);
				return true;
			}
			catch (Exception)
			{
				return false;
			}
		}
		
		public bool IsLocked {get{return _stream != null;}}
		
		/// <summary>Unlocks the file, closing the stream if open, or doing nothing otherwise.</summary>
		public void Unlock()
		{
			if (_stream != null)
			{
				_stream.Close();
				_stream = null;
			}
		}
		
		/// <summary>Unlocks the file, closing the stream if open, or doing nothing otherwise.</summary>
		public void Dispose()
		{
			this.Unlock();
		}
		
		public override string ToString()
		{
			return "File is " + (this.IsLocked ? "locked." : "unlocked.");
		}
		
	}
}
