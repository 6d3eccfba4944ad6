using System;

namespace Sage.Data.CRE.Transactional
{
    /// <summary>
    /// Exception raised for a data file with the given corruption status.
    /// </summary>
    internal class CorruptDataFileException : ApplicationException
    {
        /// <summary>
        /// Settable after construction, so a handler can read or change the reported status.
        /// </summary>
        private CorruptionStatus _status;

        /// <summary>
        /// Constructs a new CorruptDataFileException with the given status.
        /// </summary>
        public CorruptDataFileException(CorruptionStatus status)
        {
            _status = status;
        }

        /// <summary>
        /// The corruption status of the file.
        /// </summary>
        public CorruptionStatus Status
        {
            get
            {
                return _status;
            }
            set
            {
                _status = value;
            }
        }
    }
}
