using System;

namespace Sage.Data.CRE.Transactional
{
	/// <summary>
	/// TsioDictionaryFile is an IVirtualDictionaryFile C# implementation that connects to an .mkde
	/// Btrieve (as opposed to TPS) file.
	/// </summary>
	public sealed partial class TsioDictionaryFile : IVirtualDictionaryFile
	{
		private string m_filename;
		private CursorMode m_mode;
		private int m_fileNum;
		private IVirtualDictionary m_dict;

		public TsioDictionaryFile(IVirtualDataFolder dataFolder)
		{
            // TSIO doesn't need data folder so we don't keep a reference to the instance.

			this.m_filename = String.Empty;
			this.m_mode = CursorMode.Idle;
			// A value of 0 marks no open file and makes Close a no-op.
			this.m_fileNum = 0;
			this.m_dict = null;
		}

        #region IVirtualDictionaryFile Members

        public string FileName
		{
			get { return this.m_filename; }
		}

		public CursorMode Mode
		{
			get { return this.m_mode; }
		}

		public int FileNum
		{
			get { return this.m_fileNum; }
		}

		public IVirtualDictionary Dictionary
		{
			get { return this.m_dict; }
		}

		public void Close()
		{
			if (this.m_fileNum != 0)
			{
				int status = Module.tsio_cls_file((short)this.m_fileNum);
				// Only status 0 clears state. Otherwise m_fileNum stays set and Close can run
				// again.
				if (status == 0)
				{
					this.m_dict = null;
					this.m_filename = String.Empty;
					this.m_mode = CursorMode.Idle;
					this.m_fileNum = 0;
				}
				short dupKey = 0;
				Module.CheckShortStatus(status, dupKey, false, "", "");
			}
		}

		#endregion

		/// <summary>
		/// Closes any file still open at collection, then suppresses finalization.
		/// </summary>
		~TsioDictionaryFile()
		{
			try
			{
				Close();
			}
			catch (Exception)
			{
				// Errors from the native close cannot be reported during finalization.
			}
			__dtor();
		}

		public void __dtor()
		{
			GC.SuppressFinalize(this);
		}
	}
}
