using System;

namespace Sage.Data.CRE.Transactional
{
    /// <summary>
    /// XioDataFile is an IVirtualDataFile C# implementation that connects to an .mkde
    /// Xtrieve (as opposed to TPS) file.
    /// </summary>
    public sealed partial class XioDataFile : IVirtualDataFile
    {
        private IVirtualDataFolder m_df;
        private string m_filename;
        private CursorMode m_mode;
        private int m_tgn;
        private int m_fileNum;
        private IVirtualDictionary m_dict;
        private IVirtualData m_data;

        private unsafe void* DataFolder
        {
            get { return m_df.Handle.ToPointer(); }
        }

        public XioDataFile(IVirtualDataFolder df)
        {
            this.m_df = df;
            this.m_filename = String.Empty;
            this.m_mode = CursorMode.Idle;
            // A value of -1 means no transaction group. A value of 0 in m_fileNum means no file is
            // open, which Close relies on.
            this.m_tgn = -1;
            this.m_fileNum = 0;
            this.m_dict = null;
            this.m_data = null;
        }

        #region IVirtualDataFile Members

        public string FileName
        {
            get {return this.m_filename;}
        }

        public CursorMode Mode
        {
            get { return this.m_mode; }
        }

        public int TransactionGroup
        {
            get { return this.m_tgn; }
        }

        public int FileNum
        {
            get { return this.m_fileNum; }
        }

        public IVirtualDictionary Dictionary
        {
            get { return this.m_dict; }
        }

        public IVirtualData Data
        {
            get { return this.m_data; }
        }

        /// <summary>
        /// Returns the raw status without passing it to Module.CheckStatus, so the caller must check it.
        /// </summary>
        public unsafe int ActivateKey(int keyNumber, bool activate)
        {
            // Activates or deactivates the given key.
            int status;
            if (activate)
            {
                status = Module.xio_activate_key(this.DataFolder, (short)this.m_fileNum, (short)keyNumber);
            }
            else
            {
                status = Module.xio_deactivate_key(this.DataFolder, (short)this.m_fileNum, (short)keyNumber);
            }
            return status;
        }

        public void Open(string filename, CursorMode mode)
        {
            Open(filename, 0, mode, true);
        }

        public unsafe void Close()
        {
            // With no file open nothing happens, so a second Close makes no native call.
            if (m_fileNum != 0)
            {
                int status = Module.xio_close_file(this.DataFolder, (short)m_fileNum);
                // Fields reset only when Module.Succeeded(status) is true. Otherwise m_fileNum stays set
                // and a later Close tries again.
                if (Module.Succeeded(status))
                {
                    m_dict = null;
                    m_data = null;
                    m_filename = String.Empty;
                    m_tgn = -1;
                    m_mode = CursorMode.Idle;
                    m_fileNum = 0;
                }
                short dupKey = 0;
                Module.CheckStatus(status, dupKey, false, "", "");
            }
        }

        #endregion

        /// <summary>
        /// Runs Close on the finalizer thread if the object was never closed, then suppresses any
        /// further finalization.
        /// </summary>
        ~XioDataFile()
        {
            try
            {
                Close();
            }
            catch (Exception)
            {
                // Errors from the native close cannot be reported during finalization.
            }
            this.__dtor();
        }

        /// <summary>
        /// Calling this directly stops the finalizer from running, so Close must then be called
        /// explicitly.
        /// </summary>
        public void __dtor()
        {
            GC.SuppressFinalize(this);
        }
    }
}
