/*
 * Wraps one record buffer of an open Xtrieve file. Every native xio_ call receives the data folder
 * pointer taken from the IVirtualDataFolder handle, along with the file and record numbers cast to
 * short. Each int status goes through a HandleError overload into Module.CheckStatus, along with
 * the operation name and a cached record description. FetchNext and FetchPrevious read on until
 * the base filter manager accepts a record. EnableRLS and DisableRLS apply a policy of 1 or 0
 * either to the whole file or to each authorization number in a list. Initialize lets one instance
 * be reused for another folder, file or record.
 */
using System;
using System.Collections;

namespace Sage.Data.CRE.Transactional
{
    /// <summary>
    /// XioRecord represents a BTRIEVE record of a BTRIEVE file.
    /// </summary>
    public sealed class XioRecord : BaseRecord, IVirtualRecord
    {
        /// <summary>
        /// Every native call goes through DataFolder, which dereferences this field, so it must be
        /// non-null before any fetch, lock, delete or RLS call.
        /// </summary>
        private IVirtualDataFolder m_df;
        /// <summary>
        /// May be null, and then no description is built and m_fd keeps its default instance.
        /// </summary>
        private IVirtualDictionary m_dict;
        private FileDef m_fd;
        /// <summary>
        /// Cached text of the form "&lt;description&gt; record". Null means it has not been built
        /// yet, and it stays null while m_dict is null.
        /// </summary>
        private string m_recordDescription;

        /// <summary>
        /// Converts the folder's IntPtr handle into the raw pointer that the xio_ signatures take.
        /// It is read again on every call, so a new m_df set by Initialize takes effect at once.
        /// </summary>
        protected override unsafe void* DataFolder
        {
            get { return m_df.Handle.ToPointer(); }
        }

        /// <summary>
        /// The description is not built here; the first HandleError call builds it. doLock is later
        /// passed to the native calls as a bool, not converted to 1 or 0.
        /// </summary>
        public XioRecord(IVirtualDataFolder df, int fileNum, int recNum, IVirtualDictionary dict)
            : base(fileNum, recNum)
        {
            this.m_df = df;
            this.m_dict = dict;
            // Assigned first so that m_fd is never null when no dictionary is given.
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
        /// Re-targets this instance, including its data folder. When dict is null, m_fd keeps the
        /// definition from the previous target.
        /// </summary>
        public void Initialize(IVirtualDataFolder df, int fileNum, int recNum, IVirtualDictionary dict)
        {
            this.m_df = df;
            this.m_fileNum = fileNum;
            this.m_recNum = recNum;
            this.m_dict = dict;
            // Must be cleared before GetRecordDescription runs, because the builder only fills a
            // null cache and would otherwise keep the text of the old record.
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
        /// Forwards a caller-supplied dupKey to CheckStatus together with the operation name and
        /// the record description.
        /// </summary>
        private bool HandleError(int status, short dupKey, bool throwExceptionOnInvalidKey, string operation)
        {
            return Module.CheckStatus(status, dupKey, throwExceptionOnInvalidKey, operation, this.GetRecordDescription());
        }

        private bool HandleError(int status, bool throwExceptionOnInvalidKey, string operation)
        {
            string recordDescription = this.GetRecordDescription();
            short dupKey = 0;
            return Module.CheckStatus(status, dupKey, throwExceptionOnInvalidKey, operation, recordDescription);
        }

        /// <summary>
        /// Sends empty operation and description strings to CheckStatus. SetRLS uses this overload.
        /// </summary>
        private bool HandleError(int status, bool throwExceptionOnInvalidKey)
        {
            short dupKey = 0;
            return Module.CheckStatus(status, dupKey, throwExceptionOnInvalidKey, "", "");
        }

        /// <summary>
        /// Built once per target. For example, a definition whose RecordDescription is "Order"
        /// yields "Order record".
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

        public unsafe bool FetchNext(int keyNum, bool doLock)
        {
            // The cast keeps the low 16 bits. A keyNum of 65537 becomes key 1.
            short sKeyNum = (short)keyNum;
            int status = Module.xio_rd_next(this.DataFolder, (short)m_fileNum, (short)m_recNum, sKeyNum, doLock);
            
            // With a filter active, each rejected record is replaced by the next read. The loop
            // stops when a record passes or a read returns a nonzero status.
            if (m_filterManager.InUse())
            {
                while (!m_filterManager.EvaluateRecord(this))  
                {
                    status = Module.xio_rd_next(this.DataFolder, (short)m_fileNum, (short)m_recNum, sKeyNum, doLock);
                    if (status != 0)
                        break;
                }
            }
            
            // Only the status of the last read is reported, so a run of rejected records that ends
            // at the end of the file reports that final read's status.
            return HandleError(status, true, "FetchNext");
        }

        public unsafe bool FetchPrevious(int keyNum, bool doLock)
        {
            short sKeyNum = (short)keyNum;
            int status = Module.xio_rd_previous(this.DataFolder, (short)m_fileNum, (short)m_recNum, sKeyNum, doLock);

            if (m_filterManager.InUse())
            {
                while (!m_filterManager.EvaluateRecord(this))
                {
                    status = Module.xio_rd_previous(this.DataFolder, (short)m_fileNum, (short)m_recNum, sKeyNum, doLock);
                    if (status != 0)
                        break;
                }
            }

            return HandleError(status, true, "FetchPrevious");
        }

        /// <summary>
        /// The single-read fetches from here to FetchGE do not consult the filter manager, so they
        /// can return records the filter would reject.
        /// </summary>
        public unsafe bool FetchFirst(int keyNum, bool doLock)
        {
            int status = Module.xio_rd_first(this.DataFolder, (short)m_fileNum, (short)m_recNum, (short)keyNum, doLock);
            return HandleError(status, true, "FetchFirst");
        }

        public unsafe bool FetchLast(int keyNum, bool doLock)
        {
            int status = Module.xio_rd_last(this.DataFolder, (short)m_fileNum, (short)m_recNum, (short)keyNum, doLock);
            return HandleError(status, true, "FetchLast");
        }

        /// <summary>
        /// This is the only fetch here that passes false for throwExceptionOnInvalidKey. Every
        /// other fetch passes true.
        /// </summary>
        public unsafe bool FetchEQ(int keyNum, bool doLock)
        {
            int status = Module.xio_rd_equal(this.DataFolder, (short)m_fileNum, (short)m_recNum, (short)keyNum, doLock);
            return HandleError(status, false, "FetchEQ");
        }

        public unsafe bool FetchCurrent(int keyNum, bool doLock)
        {
            int status = Module.xio_rd_current(this.DataFolder, (short)m_fileNum, (short)m_recNum, (short)keyNum, doLock);
            return HandleError(status, true, "FetchCurrent");
        }

        public unsafe bool FetchGT(int keyNum, bool doLock)
        {
            int status = Module.xio_rd_gt(this.DataFolder, (short)m_fileNum, (short)m_recNum, (short)keyNum, doLock);
            return HandleError(status, true, "FetchGT");
        }

        public unsafe bool FetchGE(int keyNum, bool doLock)
        {
            int status = Module.xio_rd_ge(this.DataFolder, (short)m_fileNum, (short)m_recNum, (short)keyNum, doLock);
            return HandleError(status, true, "FetchGE");
        }

        /// <summary>
        /// Uses the same native initializer as Clear. FetchDefaults returns the HandleError result,
        /// while Clear ignores it.
        /// </summary>
        public unsafe bool FetchDefaults()
        {
            int status = Module.xio_init_record(this.DataFolder, (short)m_fileNum, (short)m_recNum);
            return HandleError(status, true, "FetchDefaults");
        }

        public unsafe bool LockRecord()
        {
            int status = Module.xio_lock_record(this.DataFolder, (short)m_fileNum, (short)m_recNum);
            return HandleError(status, true, "LockRecord");
        }

        public unsafe bool UnlockAllRecords()
        {
            // Uses xio_unlock_all with the record number, whereas the TSIO record calls
            // xio_unlock_records with an extra argument of 1.
            int status = Module.xio_unlock_all(this.DataFolder, (short)m_fileNum, (short)m_recNum);
            return HandleError(status, true, "UnlockAllRecords");
        }

        public unsafe void Clear()
        {
            int status = Module.xio_init_record(this.DataFolder, (short)m_fileNum, (short)m_recNum);
            HandleError(status, true, "Clear");
        }

        public unsafe void Delete()
        {
            int status = Module.xio_del_record(this.DataFolder, (short)m_fileNum, (short)m_recNum);
            HandleError(status, true, "Delete");
        }

        public void EnableRLS(ArrayList listOfFileAndAuthNumbers)
        {
            // A policy of 1 enables the setting and 0, from DisableRLS, disables it. A null list
            // applies the policy to the whole file.
            this.SetRLS(listOfFileAndAuthNumbers, 1);
        }

        public void DisableRLS(ArrayList listOfFileAndAuthNumbers)
        {
            this.SetRLS(listOfFileAndAuthNumbers, 0);
        }

        /// <summary>
        /// With a null list, a single file-level call is made and its return value is not passed to
        /// HandleError. With an empty list, no native call is made at all.
        /// </summary>
        private unsafe void SetRLS(ArrayList list, int policy)
        {
            // If the list parameter is null, apply the policy to the whole file.

            if (list == null)
            {
                Module.xio_set_file_rls(this.DataFolder, (short) this.m_fileNum, policy);
            }
            else
            {
                // Otherwise, cycle through the list setting access for
                // each file and authorization:

                for (int index = 0; index < list.Count; index++)
                {
                    // Unboxing needs each element to be a boxed int. A boxed short or long in the
                    // list throws InvalidCastException.
                    int authorizationNumber = (int)list[index];

                    // The authorization number is cast to short, so 40000 arrives as −25536. The
                    // status is narrowed to short as well.
                    short authStatus = (short)Module.xio_set_auth_rls(this.DataFolder, (short) this.m_fileNum,
                        (short) authorizationNumber, policy);

                    // Throw exception if there is an error.
                    HandleError(authStatus, true /* throwExceptionOnInvalidKey */);
                }
            }
        }

        /// <summary>
        /// The native filter for this file and record is cleared through the data folder pointer
        /// before the base class resets its filter state.
        /// </summary>
        public override unsafe void ClearFilter()
        {
            Module.xio_clear_filter(this.DataFolder, (short)m_fileNum, (short)m_recNum);
            base.ClearFilter();
        }

    }
}
