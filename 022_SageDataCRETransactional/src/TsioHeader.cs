using System;

namespace Sage.Data.CRE.Transactional
{
    /// <summary>
    /// TsioHeader represents the header of a Tsio type file.
    /// </summary>
    public sealed class TsioHeader : BaseRecord, IVirtualHeader
    {
        /// <summary>
        /// There is no data folder field, because Tsio calls need only the file and header numbers.
        /// </summary>
        private IVirtualDictionary m_dict;
        private FileDef m_fd;
        private string m_headerDescription;

        public TsioHeader(int fileNum, int recNum, IVirtualDictionary dict)
            : base(fileNum, recNum)
        {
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
        /// The header number is kept in m_recNum. The description cache is cleared and rebuilt, so
        /// error text names the new header.
        /// </summary>
        public void Initialize(int fileNum, int headNum, IVirtualDictionary dict)
        {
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
        /// Header errors always pass false for throwExceptionOnInvalidKey.
        /// </summary>
        private bool HandleError(short status, string operation)
        {
            string headerDescription = this.GetHeaderDescription();
            short dupKey = 0;
            return Module.CheckShortStatus(status, dupKey, false, operation, headerDescription);
        }

        private bool HandleError(short status)
        {
            short dupKey = 0;
            return Module.CheckShortStatus(status, dupKey, false, "", "");
        }

        /// <summary>
        /// For a HeaderDescription of "Invoice" this gives "Invoice header". It is null when there
        /// is no dictionary.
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

        public bool FetchCurrent(bool doLock)
        {
            short status = Module.tsio_rd_header((short)m_fileNum, (short)m_recNum, (short)(doLock ? 1 : 0));
            if (!HandleError(status, "FetchCurrent"))
                return false;
            // The filter judges the header just read, and a rejection returns false.
            if (m_filterManager.InUse())
            {
                if (!m_filterManager.EvaluateRecord(this))
                    return false;
            }
            return true;
        }

        public void ReleaseCurrent()
        {
            short status = Module.tsio_free_header((short)m_fileNum, (short)m_recNum);
            HandleError(status, "ReleaseCurrent");
        }

        public void Update()
        {
            short status = Module.tsio_wr_header((short)m_fileNum, (short)m_recNum);
            HandleError(status, "Update");
        }
    }
}
