/*
 * Keeps a native data folder handle behind IVirtualDataFolder. Xio files, headers and records turn
 * Handle into the pointer that they pass to every native call.
 */
using System;

namespace Sage.Data.CRE.Transactional
{
    /// <summary>
    /// DataFolder is an IVirtualDataFolder C# implementation.
    /// </summary>
    public sealed partial class DataFolder : IVirtualDataFolder
    {

        /// <summary>
        /// Handed out unchanged by Handle. Xio types call ToPointer on it, so its value has to be a
        /// handle that the native xio_ calls accept.
        /// </summary>
        private IntPtr m_handle;
        private string m_folder;
        private bool m_exclusive;

        #region IVirtualDataFolder Members

        public IntPtr Handle
        {
            get
            {
                return this.m_handle;
            }
        }

        #endregion

    }
}
