/*
 * Defines the event arguments for node operations: a base type carrying the node, one that adds a
 * byte count and a journal flag, and one that adds an exception. Update is internal, so only this
 * assembly refills them. Each override clears its extra fields, so a reused instance never carries
 * values over from an earlier event.
 */
using System;

namespace Sage.Data.File
{
    /// <summary>
    /// Summary description for FileCompare.
    /// </summary>
    public class NodeOpEventArgs : System.EventArgs
    {
        private IFileSystemNode node;

        public NodeOpEventArgs()
        {
            node = null;
        }

        public IFileSystemNode Node
        {
            get
            {
                return node;
            }
        }

        internal virtual void Update( IFileSystemNode nodeVal )
        {
            node = nodeVal;
        }
    }

    public class UpdateNodeOpEventArgs : NodeOpEventArgs
    {
        private ulong bytes;
        private bool updateJournal;

        public UpdateNodeOpEventArgs()
        {
            bytes = 0;
            updateJournal = false;
        }

        public ulong Bytes
        {
            get
            {
                return bytes;
            }
        }

        public bool UpdateJournal
        {
            get
            {
                return updateJournal;
            }
        }

        internal override void Update( IFileSystemNode nodeVal )
        {
            base.Update( nodeVal );
            bytes = 0;
            updateJournal = false;
        }

        /// <summary>
        /// Calls the overridden Update first, which clears bytes and the flag, and only then sets
        /// them. The reverse order would wipe the new values.
        /// </summary>
        internal void Update( IFileSystemNode node, ulong by, bool updateJrnl )
        {
            this.Update( node );
            bytes = by;
            updateJournal = updateJrnl;
        }
    }

    public class ExceptionNodeOpEventArgs : NodeOpEventArgs
    {
        private System.Exception exception;

        public Exception NodeException
        {
            get
            {
                return exception;
            }
        }

        internal override void Update( IFileSystemNode nodeVal )
        {
            base.Update( nodeVal );
            exception = null;
        }

        internal void Update( IFileSystemNode node, System.Exception ex )
        {
            this.Update( node );
            exception = ex;
        }
    }
}
