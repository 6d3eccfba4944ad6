/*
 * Wraps one record buffer of an open TSIO file. The file and record numbers held by BaseRecord are
 * cast to short and passed to Module.tsio_ calls that fetch, lock, clear and delete. Each status
 * goes through a HandleError overload into Module.CheckShortStatus, along with the operation name
 * and a record description built from the dictionary and then cached. FetchNext and FetchPrevious
 * apply the base filter manager by reading on until a record passes. Initialize lets one instance
 * be pointed at another file or record, and the RLS methods have empty bodies.
 */
using System;
using System.Collections;

namespace Sage.Data.CRE.Transactional
{
    /// <summary>
    /// TsioRecord represents a single record of a Tsio type file.
    /// </summary>
    public sealed class TsioRecord : BaseRecord, IVirtualRecord
    {
        /// <summary>
        /// Source of the record and file definitions. It may be null, and then no description is
        /// built and m_fd keeps its default instance.
        /// </summary>
        private IVirtualDictionary m_dict;
        private FileDef m_fd;
        /// <summary>
        /// Cached text of the form "&lt;description&gt; record". Null means it has not been built
        /// yet, and it stays null for as long as m_dict is null.
        /// </summary>
        private string m_recordDescription;

        /// <summary>
        /// The description is not built here. The first HandleError call that needs it builds it,
        /// whereas Initialize builds it at once.
        /// </summary>
        public TsioRecord(int fileNum, int recNum, IVirtualDictionary dict)
            : base(fileNum, recNum)
        {
            this.m_dict = dict;
            // Assigned first so that m_fd is never null, even when no dictionary is given.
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
        /// Re-targets this instance at another file or record. When dict is null, m_fd keeps the
        /// definition from the previous target.
        /// </summary>
        public void Initialize(int fileNum, int recNum, IVirtualDictionary dict)
        {
            this.m_fileNum = fileNum;
            this.m_recNum = recNum;
            this.m_dict = dict;
            // Must be cleared before GetRecordDescription runs; otherwise the cached text of the
            // old record number would survive, because the builder only fills a null cache.
            this.m_recordDescription = null;

            GetRecordDescription();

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
        /// Lets a caller pass its own dupKey through to CheckShortStatus, together with the
        /// operation name and the record description.
        /// </summary>
        private bool HandleError(short status, short dupKey, bool throwExceptionOnInvalidKey, string operation)
        {
            return Module.CheckShortStatus(status, dupKey, throwExceptionOnInvalidKey, operation, this.GetRecordDescription());
        }

        private bool HandleError(short status, bool throwExceptionOnInvalidKey, string operation)
        {
            string recordDescription = this.GetRecordDescription();
            short dupKey = 0;

            return Module.CheckShortStatus(status, dupKey, throwExceptionOnInvalidKey, operation, recordDescription);
        }

        /// <summary>
        /// Passes empty operation and description strings, so status messages from this overload
        /// name neither.
        /// </summary>
        private bool HandleError(short status, bool throwExceptionOnInvalidKey)
        {
            short dupKey = 0;
            return Module.CheckShortStatus(status, dupKey, throwExceptionOnInvalidKey, "", "");
        }

        /// <summary>
        /// Built once per target and then reused. For example, a definition whose RecordDescription
        /// is "Invoice" yields "Invoice record".
        /// </summary>
        private string GetRecordDescription()
        {
            if ((this.m_recordDescription == null) && (this.m_dict != null))
            {
                RecordDef rd = this.m_dict.GetRecordDef(this.m_recNum);
                this.m_recordDescription = String.Format("{0} record", rd.RecordDescription);
            }
            return this.m_recordDescription;
        }

        public int RecordNum
        {
            get { return this.m_recNum; }
        }

        public IVirtualDictionary Dictionary
        {
            get { return this.m_dict; }
        }

        /// <summary>
        /// Each cast keeps the low 16 bits. A keyNum of 70000 reaches the native call as 4464,
        /// because 70000 − 65536 = 4464.
        /// </summary>
        public bool FetchNext(int keyNum, bool doLock)
        {
            short sDoLock = (short)(doLock ? 1 : 0);
            short sKeyNum = (short)keyNum;
            short status = Module.tsio_rd_next((short)m_fileNum, (short)m_recNum, sKeyNum, sDoLock);

            // With a filter active, each record that fails EvaluateRecord is skipped by reading
            // the next one. The loop ends when a record passes or a read returns a nonzero status,
            // and that status is then reported.
            if (m_filterManager.InUse())
            {
                while (!m_filterManager.EvaluateRecord(this)) 
                {
                    status = Module.tsio_rd_next((short)m_fileNum, (short)m_recNum, sKeyNum, sDoLock);
                    if (status != 0)
                        break;
                }
            }

            // Only the status of the last read reaches HandleError, so a rejection by the filter
            // followed by end of file is reported as that read's status.
            return HandleError(status, true, "FetchNext");
        }

        public bool FetchPrevious(int keyNum, bool doLock)
        {
            short sDoLock = (short)(doLock ? 1 : 0);
            short sKeyNum = (short)keyNum;
            short status = Module.tsio_rd_previous((short)m_fileNum, (short)m_recNum, sKeyNum, sDoLock);

            if (m_filterManager.InUse())
            {
                while (!m_filterManager.EvaluateRecord(this))
                {
                    status = Module.tsio_rd_previous((short)m_fileNum, (short)m_recNum, sKeyNum, sDoLock);
                    if (status != 0)
                        break;
                }
            }

            return HandleError(status, true, "FetchPrevious");
        }

        /// <summary>
        /// FetchFirst, FetchLast, FetchEQ, FetchCurrent, FetchGT and FetchGE read once and do not
        /// consult the filter manager.
        /// </summary>
        public bool FetchFirst(int keyNum, bool doLock)
        {
            short status = Module.tsio_rd_first((short)m_fileNum, (short)m_recNum, (short)keyNum, (short)(doLock ? 1 : 0));
            return HandleError(status, true, "FetchFirst");
        }

        public bool FetchLast(int keyNum, bool doLock)
        {
            short status = Module.tsio_rd_last((short)m_fileNum, (short)m_recNum, (short)keyNum, (short)(doLock ? 1 : 0));
            return HandleError(status, true, "FetchLast");
        }

        /// <summary>
        /// This is the only fetch here that passes false for throwExceptionOnInvalidKey. All the
        /// other fetches pass true.
        /// </summary>
        public bool FetchEQ(int keyNum, bool doLock)
        {
            short status = Module.tsio_rd_record((short)m_fileNum, (short)m_recNum, (short)keyNum, (short)(doLock ? 1 : 0));
            return HandleError(status, false, "FetchEQ");
        }

        public bool FetchCurrent(int keyNum, bool doLock)
        {
            short status = Module.tsio_rd_current((short)m_fileNum, (short)m_recNum, (short)keyNum, (short)(doLock ? 1 : 0));
            return HandleError(status, true, "FetchCurrent");
        }

        public bool FetchGT(int keyNum, bool doLock)
        {
            // The native status comes back as int and is cast to short for CheckShortStatus, so
            // only its low 16 bits are checked.
            int status = Module.tsio_rd_gt((short)m_fileNum, (short)m_recNum, (short)keyNum, (short)(doLock ? 1 : 0));
            return HandleError((short)status, true, "FetchGT");
        }

        public bool FetchGE(int keyNum, bool doLock)
        {
            int status = Module.tsio_rd_ge((short)m_fileNum, (short)m_recNum, (short)keyNum, (short)(doLock ? 1 : 0));
            return HandleError((short)status, true, "FetchGE");
        }

        public bool FetchDefaults()
        {
            // This calls the same native initializer as Clear, but FetchDefaults returns the
            // HandleError result while Clear discards it.
            int status = Module.tsio_init_record((short)m_fileNum, (short)this.m_recNum);
            return HandleError((short)status, true, "FetchDefaults");
        }

        public bool LockRecord()
        {
            int status = Module.tsio_lock_record((short)m_fileNum, (short)m_recNum);
            return HandleError((short)status, true, "LockRecord");
        }

        public bool UnlockAllRecords()
        {
            // This calls the xio_ unlock routine rather than a tsio_ routine, with a final
            // argument of 1.
            int status = Module.xio_unlock_records((short)m_fileNum, (short)m_recNum, 1);
            return HandleError((short)status, true, "UnlockAllRecords");
        }

        public void Clear()
        {
            short status = Module.tsio_init_record((short)m_fileNum, (short)m_recNum);
            HandleError(status, true, "Clear");
        }

        public void Delete()
        {
            int status = Module.tsio_del_record((short)m_fileNum, (short)m_recNum);
            HandleError((short)status, true, "Delete");
        }

        /// <summary>
        /// The body is empty, so the list is ignored for TSIO records, and DisableRLS does the
        /// same.
        /// </summary>
        public void EnableRLS(ArrayList listOfFileAndAuthNumbers)
        {
        }

        public void DisableRLS(ArrayList listOfFileAndAuthNumbers)
        {
        }

        /// <summary>
        /// The native filter for this file and record is cleared before the base class resets its
        /// own filter state.
        /// </summary>
        public override void ClearFilter()
        {
            Module.tsio_clear_filter((short)m_fileNum, (short)m_recNum);
            base.ClearFilter();
        }

    }
}
