using System;

namespace Sage.Data.CRE.Transactional
{
    /// <summary>
    /// XioDictionaryFile is an IVirtualDictionaryFile C# implementation that connects to an .mkde
    /// Xtrieve (as opposed to TPS) file.
    /// </summary>
    public sealed partial class XioDictionaryFile : IVirtualDictionaryFile
    {
        private IVirtualDataFolder m_df;
        private string m_filename;
        private CursorMode m_mode;
        private int m_fileNum;
        private IVirtualDictionary m_dict;

        private unsafe void* DataFolder
        {
            get { return m_df.Handle.ToPointer(); }
        }

        public XioDictionaryFile(IVirtualDataFolder df)
        {
            this.m_df = df;
            this.m_filename = String.Empty;
            this.m_mode = CursorMode.Idle;
            // A value of 0 means no file is open, and Close checks it before any native call.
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

        public unsafe void Close()
        {
            if (m_fileNum != 0)
            {
                int status = Module.xio_close_file(this.DataFolder, (short)m_fileNum);
                // State resets only when Module.Succeeded(status) is true. Otherwise m_fileNum stays set,
                // so a later Close retries.
                if (Module.Succeeded(status))
                {
                    m_dict = null;
                    m_filename = String.Empty;
                    m_mode = CursorMode.Idle;
                    m_fileNum = 0;
                }
                short dupKey = 0;
                Module.CheckStatus(status, dupKey, false, "", "");
            }
        }

        #endregion

        /// <summary>
        /// Closes a file still open at collection, then suppresses further finalization.
        /// </summary>
        ~XioDictionaryFile()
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
