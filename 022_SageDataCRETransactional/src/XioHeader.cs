using System;

namespace Sage.Data.CRE.Transactional
{
    /// <summary>
    /// XioHeader represents a SETI header of a BTRIEVE file.
    /// </summary>
    public sealed class XioHeader : BaseRecord, IVirtualHeader
    {
        private IVirtualDataFolder m_df;
        private IVirtualDictionary m_dict;
        private FileDef m_fd;
        /// <summary>
        /// Cached "&lt;description&gt; header" text, rebuilt after Initialize changes the header
        /// number.
        /// </summary>
        private string m_headerDescription;        

        protected override unsafe void* DataFolder
        {
            get { return m_df.Handle.ToPointer(); }
        }

        public XioHeader(IVirtualDataFolder df, int fileNum, int headNum, IVirtualDictionary dict)
            : base(fileNum, headNum)
        {
            this.m_df = df;
            this.m_dict = dict;
            this.m_fd = new FileDef();

            // IVirtualDictionary.GetFileDef returns a new instance of FileDef
            // if a type mismatch error occurs while getting a field or data 
            // member of FileDef. That way, we don't have to catch exceptions
            // when wrapping the late bound API on a per-request basis.

            if (this.m_dict != null)
            {
                this.m_fd = this.m_dict.GetFileDef();
            }
        }

        /// <summary>
        /// The header number is stored in m_recNum, which HeaderNum and every Module call read.
        /// </summary>
        public void Initialize(IVirtualDataFolder df, int fileNum, int headNum, IVirtualDictionary dict)
        {
            this.m_df = df;
            this.m_fileNum = fileNum;
            this.m_recNum = headNum;
            this.m_dict = dict;
            this.m_headerDescription = null;

            GetHeaderDescription();

            // IVirtualDictionary.GetFileDef returns a new instance of FileDef 
            // if a type mismatch error occurs while getting a field or data 
            // member of FileDef. That way, we don't have to catch exceptions
            // when wrapping the late bound API on a per-request basis.

            if (this.m_dict != null)
            {
                this.m_fd = this.m_dict.GetFileDef();
            }
        }

        /// <summary>
        /// All header errors pass false for throwExceptionOnInvalidKey.
        /// </summary>
        private bool HandleError(int status, string operation)
        {
            string headerDescription = this.GetHeaderDescription();
            short dupKey = 0;
            return Module.CheckStatus(status, dupKey, false, operation, headerDescription);
        }

        private bool HandleError(int status)
        {
            short dupKey = 0;
            return Module.CheckStatus(status, dupKey, false, "", "");
        }

        /// <summary>
        /// For a HeaderDescription of "Invoice" the result is "Invoice header". It is null when
        /// there is no dictionary.
        /// </summary>
        private string GetHeaderDescription()
        {
            if ((this.m_headerDescription == null) && (this.m_dict != null))
            {
                HeadDef hd = this.m_dict.GetHeadDef(this.m_recNum);
                this.m_headerDescription = String.Format("{0} header", hd.HeaderDescription);
            }
            return this.m_headerDescription;
        }

        public int HeaderNum
        {
            get
            {
                return this.m_recNum;
            }
        }

        public IVirtualDictionary Dictionary
        {
            get
            {
                return this.m_dict;
            }
        }

        public unsafe bool FetchCurrent(bool doLock)
        {
            // The filter runs after the fetch, so it judges the freshly read buffer, and a
            // rejected header returns false.
            int status = Module.xio_rd_header(this.DataFolder, (short)m_fileNum, (short)m_recNum, doLock);
            bool result = HandleError(status, "FetchCurrent");
            if (result && m_filterManager.InUse())
            {
                if (!m_filterManager.EvaluateRecord(this))
                    return false;
            }
            return result;
        }

        public unsafe void ReleaseCurrent()
        {
            int status = Module.xio_free_header(this.DataFolder, (short)m_fileNum, (short)m_recNum);
            HandleError(status, "ReleaseCurrent");
        }

        public void Update()
        {
            // Unlike the other calls, this one takes no data folder handle.
            int status = Module.xio_wr_header((short)m_fileNum, (short)m_recNum);
            HandleError(status, "Update");
        }
    }
}
