/*
 * Keeps an in-memory tree of directories and files, with each directory keying its children by ID
 * without regard to case. Add and Replace accept a name anywhere below this directory and first
 * create any missing intermediate directories, marking them virtual. CheckedAdd then reuses an
 * existing child of the same type or rejects a type clash. Find follows the same path to look up a
 * node, rerouting paths that pass through PVData into the owning data file's data directory. Walk
 * and Match drive visitor traversal over the tree.
 */
using System;
using System.Collections;

namespace Sage.Data.File
{
    /// <summary>
    /// Summary description for DirectoryNode.
    /// </summary>
    public class DirectoryNode : IFileSystemNode, IEnumerable
    {
        private FileSystemName _name;
        private Hashtable _children;
        private Hashtable _attrs;

        public DirectoryNode( string name )
            : this( new FileSystemName( name ) )
        {
        }

        /// <summary>
        /// Names carrying a base name or extension are rejected. Child keys are case-insensitive,
        /// so IDs that differ only in case collide.
        /// </summary>
        public DirectoryNode( FileSystemName name )
        {
            if( name.BasenameExt != string.Empty )
            {
                throw new System.ArgumentException( "Name must be a directory, there should not be a basename or extension." );
            }
            _name = name;
            _children = new Hashtable( new CaseInsensitiveHashCodeProvider(), new CaseInsensitiveComparer() );
            _attrs = new Hashtable();
        }

        /// <summary>
        /// The getter returns null for an unknown name. The setter adds or overwrites with no type
        /// check.
        /// </summary>
        public IFileSystemNode this[ string name ]
        {
            get
            {
                return (IFileSystemNode)_children[name];
            }
            set
            {
                _children[name] = value;
            }
        }

        public bool IsEmpty
        {
            get
            {
                return Count == 0;
            }
        }

        public int Count
        {
            get
            {
                return _children.Count;
            }
        }

        public bool Contains( string name )
        {
            return _children.Contains( name );
        }

        /// <summary>
        /// Adding the same ID twice returns the first node, so attributes already set on it survive
        /// and a newly passed node object is dropped. An existing virtual directory becomes real
        /// when it is added explicitly.
        /// </summary>
        private static IFileSystemNode CheckedAdd( DirectoryNode parent, IFileSystemNode child )
        {
            IFileSystemNode prev = parent[child.ID];
            if( prev == null )
            {
                parent[child.ID] = child;
                return child;
            }
            else if( prev.GetType() == child.GetType() )
            {
                // might be redundant, but regardless of what file type of node the child
                // is, the parent is a directory and it exists, so it cannot be virtual.
                if( prev is DirectoryNode )
                {
                    ( (DirectoryNode)prev ).SetVirtual( false );
                }
                return prev;
            }

            throw new System.ArgumentException( "Child node to add doesn't match type of existing node." );
        }

        public IFileSystemNode Add( FileSystemName child )
        {
            DirectoryNode parent = EnsureParent( child );

            if( child.IsFolder )
            {
                return CheckedAdd( parent, new DirectoryNode( child ) );
            }
            else
            {
                return CheckedAdd( parent, new FileNode( child ) );
            }
        }

        public IFileSystemNode Add( IFileSystemNode node )
        {
            DirectoryNode parent = EnsureParent( node.Name );

            return CheckedAdd( parent, node );
        }

        /// <summary>
        /// Unlike Add, this overwrites any existing child with the same ID, even one of a different
        /// type.
        /// </summary>
        public IFileSystemNode Replace( IFileSystemNode node )
        {
            DirectoryNode parent = EnsureParent( node.Name );
            parent[node.ID] = node;
            return node;
        }

        public void Remove( string name )
        {
            _children.Remove( name );
        }

        /// <summary>
        /// Non-directories, including a name that is not present, go straight to Remove. A
        /// directory is removed only when it has no children.
        /// </summary>
        public void RemoveIfEmpty( string name )
        {
            IFileSystemNode node = this[name];
            if( node is DirectoryNode )
            {
                if( ( (DirectoryNode)node ).Count == 0 )
                {
                    this.Remove( name );
                }
            }
            else
            {
                this.Remove( name );
            }
        }

        internal void SetVirtual( bool v )
        {
            _attrs[AttributeKeys.Virtual] = v;
        }

        /// <summary>
        /// Returns null when child is not under this directory, when a step along the path is
        /// missing, or when a step is a plain file.
        /// </summary>
        public IFileSystemNode Find( FileSystemName child )
        {
            string share = FileSystemName.CommonBase( _name, child );
            if( !FileSystemName.Compare( share, _name.Path ) )
            {
                return null;
            }

            string[] parts = _name.Directories;
            string[] childDirs = child.Directories;

            // Replaces PVData and the data-directory folder after it with the data file's name.
            // For example, directories a, PVData, rep_dat, sub become a, rep.dat, sub, so the loop
            // below steps from a into the DataFileNode and then into its Data.
            if( DataFileNode.PartOfDataDir( child ) )
            {
                string[] newChildDirs = new string[childDirs.Length - 1];
                FileSystemName dFileNameSrc = DataFileNode.DataDirFromPath( child );
                FileSystemName dFileName = DataFileNode.NameFromDataDir( dFileNameSrc );
                int numAllow = 0;
                for( int di = 0; di < childDirs.Length; di++ )
                {
                    string tmp = childDirs[di].ToUpper();
                    string tmp2 = DataFileNode.PVData.ToUpper();
                    if( tmp != tmp2 )
                    {
                        newChildDirs[di - numAllow] = childDirs[di];
                    }
                    else
                    {
                        newChildDirs[di] = dFileName.BasenameExt;
                        numAllow = 1;
                        di++;
                    }
                }
                childDirs = newChildDirs;
            }


            DirectoryNode curNode = this;
            // Begins at this directory's depth, relying on the CommonBase check above for the
            // leading directories.
            for( int i = parts.Length; i < childDirs.Length; i++ )
            {
                IFileSystemNode tmp = curNode[childDirs[i]];

                if( tmp == null )
                {
                    return null;
                }
                else if( tmp is DirectoryNode )
                {
                    curNode = (DirectoryNode)tmp;
                }
                else if( tmp is DataFileNode )
                {
                    DataFileNode tmpDfn = tmp as DataFileNode;
                    curNode = tmpDfn.Data;
                }
                else
                {
                    return null;
                }
            }

            // For a folder name, the loop has already reached it. For a file name, one final
            // lookup by base name plus extension is made.
            if( child.IsFolder )
            {
                return curNode;
            }
            else
            {
                return curNode[child.BasenameExt];
            }
        }

        /// <summary>
        /// Adding a\b\c\f.txt to directory a\ creates b and c as virtual directories if they are
        /// missing and returns c. Adding the folder a\b\c\ creates only b and returns it, and the
        /// caller then adds c itself.
        /// </summary>
        private DirectoryNode EnsureParent( FileSystemName child )
        {
            string share = FileSystemName.CommonBase( _name, child );
            if( !FileSystemName.Compare( share, _name.Path ) )
            {
                throw new System.ArgumentException( "Name must have a common base with this directory.", "child" );
            }

            // ensure all (virtual) parents between this folder and child are created so we can add the
            // child to the immediate parent without creating them automatically
            // assumption is that if parent is virtual it was created here for the express purpose of
            // serving as a viable ancestral trail to the child - otherwise it wouldn't have been created.

            string[] parts = _name.Directories;
            string[] childDirs = child.Directories;

            // will be same as childDirs.Length if child is a file, otherwise it just excludes
            // the last directory (which is the child folder, in this case) from the processing
            int last = child.IsFolder ? childDirs.Length - 1 : childDirs.Length;
            DirectoryNode parent = this;
            for( int i = parts.Length; i < last; i++ )
            {
                IFileSystemNode tmp = parent[childDirs[i]];
                if( tmp == null )
                {
                    string vol = null;
                    if( child.IsAbsolute )
                    {
                        vol = child.Volume;
                    }
                    // Builds the intermediate directory's name from the first i+1 directories,
                    // keeping the volume only when the name is absolute.
                    string dir = FileSystemName.CombineDirectories( vol, childDirs, 0, i + 1 );

                    DirectoryNode dn = new DirectoryNode( dir );
                    dn.SetVirtual( true );
                    parent[dn.ID] = dn;
                    parent = dn;
                }
                else if( tmp is DirectoryNode )
                {
                    parent = (DirectoryNode)tmp;
                }
                else
                {
                    // A file whose ID equals a directory needed on the path blocks that path.
                    throw new System.ArgumentException( "A directory in file system name matches an existing file.", "child" );
                }
            }

            // don't need to add the child directory, just ensure the direct subtree to this directory
            return parent;
        }

        protected void WalkChildren( FileContext context, IFileTreeVisitor visitor )
        {
            foreach( IFileSystemNode node in _children.Values )
            {
                node.Walk( context, visitor );
            }
        }

        /// <summary>
        /// The last directory name, falling back to _name.Directory when the name has no
        /// directories.
        /// </summary>
        public string ID
        {
            get
            {
                string[] dirs = _name.Directories;
                if( dirs.Length == 0 )
                {
                    return _name.Directory;
                }
                return dirs[dirs.Length - 1];
            }
        }

        public FileSystemName Name
        {
            get
            {
                return _name;
            }
        }

        public Hashtable Attributes
        {
            get
            {
                return _attrs;
            }
        }

        public string Attribute( string attr )
        {
            object attrStr = _attrs[attr];
            if( attrStr != null )
            {
                return attrStr.ToString();
            }
            return string.Empty;
        }

        public bool FlagAttribute( string attr )
        {
            object oFlag = _attrs[attr];
            return ( _attrs[attr] != null && (bool)oFlag );
        }

        /// <summary>
        /// Children are visited, and VisitDirectory_End called, only when VisitDirectory_Begin
        /// returns true. Child order follows the hashtable, so it is unspecified.
        /// </summary>
        public void Walk( FileContext context, IFileTreeVisitor visitor )
        {
            context.Push( this );
            if( visitor.VisitDirectory_Begin( context ) )
            {
                this.WalkChildren( context, visitor );
                visitor.VisitDirectory_End( context );
            }
            context.Pop();
        }

        public IEnumerator GetEnumerator()
        {
            return this._children.Values.GetEnumerator();
        }

        public IFileSystemNode[] Match( params FileContextMatch[] matches )
        {
            MatchVisitor visitor = new MatchVisitor( matches, false );
            FileContext context = new FileContext();
            this.Walk( context, visitor );
            return visitor.Results;
        }

        public IFileSystemNode[] MatchAll( params FileContextMatch[] matches )
        {
            MatchVisitor visitor = new MatchVisitor( matches, true );
            FileContext context = new FileContext();
            this.Walk( context, visitor );
            return visitor.Results;
        }
    }
}
