using System;
using System.Collections;

namespace Sage.Data.CRE.Transactional
{
	/// <summary>
	/// Opens data files of one data folder for a caller that checks their access: OpenDataFile
	/// gives a handle (0 when the open failed) and XioStatus the engine status of that open
	/// (tsErrorCodes); a file stays open, and so reserved, until CloseDataFile.
	/// </summary>
	public class FileOpenerUtility
	{
		private readonly string _path;
		private readonly DataFolder _folder;
		private readonly Hashtable _files = new Hashtable();
		private short _status;

		public FileOpenerUtility(string dataFolder, string uid, string pwd)
		{
			_path = dataFolder.TrimEnd('\\', '/');
			_folder = new DataFolder(_path, CursorMode.Compatible, uid, pwd);
		}

		public short OpenDataFile(string name, string extension)
		{
			XioDataFile file = new XioDataFile(_folder);
			try
			{
				file.Open(System.IO.Path.Combine(_path, name + "." + extension), CursorMode.ReadOnly);
			}
			catch (TSMarshalDataException e)
			{
				_status = (short)e.GetErrorCode();
				return 0;
			}
			_status = (short)tsErrorCodes.NO_ERROR;
			_files[(short)file.FileNum] = file;
			return (short)file.FileNum;
		}

		public short XioStatus()
		{
			return _status;
		}

		public void CloseDataFile(short handle)
		{
			((XioDataFile)_files[handle]).Close();
			_files.Remove(handle);
		}
	}
}
