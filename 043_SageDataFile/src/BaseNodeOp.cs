/*
 * Walks a tree of file system nodes and applies one file operation to each, and the subclasses
 * here delete, copy or clean up the real files on disk. Execute takes each given node in turn,
 * raises BeforeNodeOp and AfterNodeOp around it, and hands it to NodeOp, which dispatches by node
 * type. DirectoryOp recurses through children between the DoBeforeDirOp and DoAfterDirOp hooks,
 * and DataFileOp handles a data file's data directory before the data file itself. Subclasses
 * supply DoNodeOp for single files and override the hooks they need. One event-args object of each
 * kind is reused for every event raised, so a handler sees it overwritten by the next event.
 */
using System;
using System.IO;     // ugly but we need File.Copy and File.Delete

namespace Sage.Data.File
{
    /// <summary>
    /// Summary description for a nodo operaton
    /// </summary>
    public abstract class BaseNodeOp
    {
        public event NodeOpHandler BeforeNodeOp;
        public event UpdateNodeOpHandler UpdateNodeOp;
        public event NodeOpHandler AfterNodeOp;
        public event ExceptionNodeOpHandler CleanupNodeOp;
        public event ExceptionNodeOpHandler CleanupSubNodeOp;
        /// <summary>
        /// Reused for every Before, After and Cleanup event. Update resets the node and exception
        /// before each raise, so a handler must copy any value it wants to keep.
        /// </summary>
        private ExceptionNodeOpEventArgs eventArgs;
        private UpdateNodeOpEventArgs updateArgs;
        /// <summary>
        /// Set through the write-only CancelableThread property. While it is null, Execute never
        /// stops early.
        /// </summary>
        private ICancelableThread cancelableThread;

        // this is a class-supported method over which derived classes can
        // factor the easy traversal of the two main routines.
        protected abstract void DoNodeOp( IFileSystemNode node, bool honorSkip );

        public BaseNodeOp()
        {
            eventArgs = new ExceptionNodeOpEventArgs();
            updateArgs = new UpdateNodeOpEventArgs();
        }

        public ICancelableThread CancelableThread
        {
            set
            {
                cancelableThread = value;
            }
        }

        protected virtual void OnBeforeNodeOp( IFileSystemNode node )
        {
            if( BeforeNodeOp != null )
            {
                eventArgs.Update( node );
                BeforeNodeOp( this, eventArgs );
            }
        }

        /// <summary>
        /// Subclasses call this twice per file: once with 0 bytes and updateJournal true before
        /// touching the file, and once with the node's size and false after it.
        /// </summary>
        protected virtual void OnUpdateNodeOp( IFileSystemNode node, ulong bytes, bool updateJournal )
        {
            if( UpdateNodeOp != null )
            {
                updateArgs.Update( node, bytes, updateJournal );
                UpdateNodeOp( this, updateArgs );
            }
        }

        protected virtual void OnAfterNodeOp( IFileSystemNode node )
        {
            if( AfterNodeOp != null )
            {
                eventArgs.Update( node );
                AfterNodeOp( this, eventArgs );
            }
        }

        /// <summary>
        /// Raises CleanupNodeOp with the node and exception. Execute ignores the returned false and
        /// rethrows in every case.
        /// </summary>
        protected virtual bool OnCleanupNodeOp( IFileSystemNode node, Exception ex )
        {
            if( CleanupNodeOp != null )
            {
                eventArgs.Update( node, ex );
                CleanupNodeOp( this, eventArgs );
            }
            return false;
        }

        /// <summary>
        /// Returning true makes SubNodeOp rethrow, so by default a failure on a file inside a
        /// directory ends the whole walk. An override that returns false lets the walk go on to the
        /// next sibling.
        /// </summary>
        protected virtual bool OnCleanupSubNodeOp( IFileSystemNode node, Exception ex )
        {
            if( CleanupSubNodeOp != null )
            {
                eventArgs.Update( node, ex );
                CleanupSubNodeOp( this, eventArgs );
            }
            return true;
        }

        /// <summary>
        /// Falls back to 1 when the node has no FileSize attribute, so progress totals still move
        /// for it. A stored value that is not a boxed ulong makes the unboxing cast throw.
        /// </summary>
        protected ulong GetFileSize( IFileSystemNode node )
        {
            ulong size = 1;
            if( node.Attributes.Contains( AttributeKeys.FileSize ) )
            {
                size = (ulong)node.Attributes[ AttributeKeys.FileSize ];
            }
            return size;
        }

        // derived classes can call this function safely

        public void Execute( params IFileSystemNode[] nodes )
        {
            Execute( true, nodes );
        }

        /// <summary>
        /// Nodes run in array order. Cancellation is checked only after a top-level node has
        /// finished, so a large directory is processed completely before the loop stops. An
        /// exception escaping a node raises CleanupNodeOp and is rethrown, and the remaining nodes
        /// are then not processed.
        /// </summary>
        public void Execute( bool honorSkip, params IFileSystemNode[] nodes )
        {
            foreach( IFileSystemNode node in nodes )
            {
                try
                {
                    OnBeforeNodeOp( node );
                    NodeOp( node, honorSkip );
                    OnAfterNodeOp( node );
                    if( cancelableThread != null && cancelableThread.HasThreadBeenAskedToCancel() )
                        break;
                }
                catch( Exception ex )
                {
                    OnCleanupNodeOp( node, ex );
                    throw;
                }
            }
        }

        private void NodeOp( IFileSystemNode node, bool honorSkip )
        {
            // With honorSkip false the SkipFlag is ignored. A top-level plain file goes to
            // DoNodeOp directly rather than through SubNodeOp, so OnCleanupSubNodeOp never gets to
            // absorb its exception.
            if( !honorSkip || !node.FlagAttribute( AttributeKeys.SkipFlag ) )
            {
                if( node is DataFileNode )
                {
                    DataFileOp( (DataFileNode)node );
                }
                else if( node is DirectoryNode )
                {
                    DirectoryOp( (DirectoryNode)node, honorSkip );
                }
                else	// FileNode
                {
                    DoNodeOp( node, honorSkip );
                }
            }
        }

        private void DirectoryOp( DirectoryNode dNode, bool honorSkip )
        {
            // DoBeforeDirOp runs before any child, which lets CopyNodes create the target folder
            // first. DoAfterDirOp runs after all children, which lets DeleteNodes remove the
            // folder once its files are gone.
            DoBeforeDirOp( dNode, honorSkip );
            foreach( IFileSystemNode child in dNode )
            {
                // A skipped subdirectory is not entered at all, so nothing beneath it is touched.
                if( honorSkip && child.FlagAttribute( AttributeKeys.SkipFlag ) )
                    continue;
                if( child is DirectoryNode )
                {
                    DirectoryOp( (DirectoryNode)child, honorSkip );
                }
                else if( child is DataFileNode )
                {
                    DataFileOp( (DataFileNode)child );
                }
                else  // FileNode
                {
                    SubNodeOp( child, honorSkip );
                }
            }
            DoAfterDirOp( dNode, honorSkip );
        }

        protected virtual void DoBeforeDirOp( DirectoryNode dNode, bool honorSkip )
        {
        }

        protected virtual void DoAfterDirOp( DirectoryNode dNode, bool honorSkip )
        {
        }

        private void DataFileOp( DataFileNode dfNode )
        {
            DoBeforeDataFileOp( dfNode );
            // The data directory's contents come before the data file itself and are processed
            // with honorSkip false, so every entry in them is handled even if it is flagged to
            // skip.
            DirectoryOp( dfNode.Data, false );  // ignore the skip flags in the data directory
            // The data file itself goes through SubNodeOp, so a failure on it can be absorbed by
            // an OnCleanupSubNodeOp override.
            SubNodeOp( dfNode, false );
            DoAfterDataFileOp( dfNode );
        }

        protected virtual void DoBeforeDataFileOp( DataFileNode dfNode )
        {
        }

        protected virtual void DoAfterDataFileOp( DataFileNode dfNode )
        {
        }

        protected void SubNodeOp( IFileSystemNode node, bool honorSkip )
        {
            try
            {
                DoNodeOp( node, honorSkip );
            }
            catch( Exception ex )
            {
                if( OnCleanupSubNodeOp( node, ex ) )
                {
                    throw;
                }
            }
        }
    }

    /// <summary>
    /// Summary description for DeleteNodes.
    /// </summary>
    public class DeleteNodes : BaseNodeOp
    {
        /// <summary>
        /// File.Delete fails on read-only files, so that attribute is cleared first. GetAttributes
        /// throws when the file is missing, so that error surfaces before any change is made.
        /// </summary>
        protected override void DoNodeOp( IFileSystemNode node, bool honorSkip )
        {
            OnUpdateNodeOp( node, 0, true );
            // so this File.GetAttributes will return the exception
            // that applied to us.
            FileAttributes fa = System.IO.File.GetAttributes( node.Name.FullName );
            if( ( fa & FileAttributes.ReadOnly ) == FileAttributes.ReadOnly )
            {
                System.IO.File.SetAttributes( node.Name.FullName, FileAttributes.Normal );
            }
            System.IO.File.Delete( node.Name.FullName );
            OnUpdateNodeOp( node, GetFileSize( node ), false );
        }

        /// <summary>
        /// Children are processed first, so by now their files are gone. Anything still on disk,
        /// such as skipped or untracked entries, keeps the folder. GetFileSystemEntries throws if
        /// the folder itself is missing.
        /// </summary>
        protected override void DoAfterDirOp( DirectoryNode dNode, bool honorSkip )
        {
            // delete the directory, but only if it is empty
            string[] contents = System.IO.Directory.GetFileSystemEntries( dNode.Name.FullName );
            if( contents.Length == 0 )
            {
                DirectoryInfo dInfo = new DirectoryInfo( dNode.Name.FullName );
                if( ( dInfo.Attributes & FileAttributes.ReadOnly ) == FileAttributes.ReadOnly )
                {
                    dInfo.Attributes = FileAttributes.Directory;	// same as Normal essentially
                }
                System.IO.Directory.Delete( dNode.Name.FullName, true );
            }
        }

        /// <summary>
        /// PVDataDir is the PVData folder shared by the data files beside this one, not this file's
        /// own data directory. That data directory was already removed by DoAfterDirOp if it was
        /// empty, so PVData goes only when no other data directory remains in it.
        /// </summary>
        protected override void DoAfterDataFileOp( DataFileNode dfNode )
        {
            // delete the pvdata directory, but only if it is empty
            string[] contents = System.IO.Directory.GetFileSystemEntries( dfNode.PVDataDir );
            if( contents.Length == 0 )
            {
                DirectoryInfo dInfo = new DirectoryInfo( dfNode.PVDataDir );
                if( ( dInfo.Attributes & FileAttributes.ReadOnly ) == FileAttributes.ReadOnly )
                {
                    dInfo.Attributes = FileAttributes.Directory;	// same as Normal essentially
                }
                System.IO.Directory.Delete( dfNode.PVDataDir );
            }
        }
    }

    /// <summary>
    /// Summary description for CopyNodes.
    /// </summary>
    public class CopyNodes : BaseNodeOp
    {
        /// <summary>
        /// A node without a Destination attribute is passed over. The destination's parent folder
        /// is created first, and an existing target file is overwritten.
        /// </summary>
        protected override void DoNodeOp( IFileSystemNode node, bool honorSkip )
        {
            IFileSystemNode dest = node.Attributes[ AttributeKeys.Destination ] as IFileSystemNode;
            if( dest != null )
            {
                OnUpdateNodeOp( node, 0, true );
                Directory.CreateDirectory( dest.Name.Path );
                System.IO.File.Copy( node.Name.FullName, dest.Name.FullName, true );
                OnUpdateNodeOp( node, GetFileSize( node ), false );
            }
        }

        /// <summary>
        /// Creates the destination folder before any children are copied, so empty source
        /// directories are reproduced too.
        /// </summary>
        protected override void DoBeforeDirOp( DirectoryNode dNode, bool honorSkip )
        {
            IFileSystemNode dest = dNode.Attributes[ AttributeKeys.Destination ] as IFileSystemNode;
            if( dest != null )
            {
                Directory.CreateDirectory( dest.Name.FullName );
            }
        }
    }

    /// <summary>
    /// Summary description for CleanupNodes.
    /// </summary>
    public class CleanupNodes : BaseNodeOp
    {
        /// <summary>
        /// Raises CleanupNodeOp rather than CleanupSubNodeOp and returns false. A file that fails
        /// to delete is therefore reported, and the walk moves on to the next one.
        /// </summary>
        protected override bool OnCleanupSubNodeOp( IFileSystemNode node, Exception ex )
        {
            base.OnCleanupNodeOp( node, ex );
            return false;
        }

        /// <summary>
        /// Unlike DeleteNodes, this does not clear the read-only attribute, so deleting such a file
        /// throws and ends up in the handler above.
        /// </summary>
        protected override void DoNodeOp( IFileSystemNode node, bool honorSkip )
        {
            OnUpdateNodeOp( node, 0, true );
            System.IO.File.Delete( node.Name.FullName );
            OnUpdateNodeOp( node, GetFileSize( node ), false );
        }

        /// <summary>
        /// The recursive delete also removes skipped or untracked entries. A failure is reported
        /// through CleanupNodeOp and then swallowed.
        /// </summary>
        protected override void DoAfterDirOp( DirectoryNode dNode, bool honorSkip )
        {
            try
            {
                // must delete recursively else the Directory.Delete will throw an exception
                // because the directory is not empty (must use a new overload).
                Directory.Delete( dNode.Name.FullName, true );
            }
            catch( Exception ex )
            {
                this.OnCleanupNodeOp( dNode, ex );
            }
        }
    }
}
