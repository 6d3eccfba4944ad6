/*
 * Stack of nodes from the walk's starting node down to the current one, pushed and popped by each
 * node's Walk. Node is the top of the stack, and the typed properties return it cast, or null when
 * it is of another type.
 */
using System;
using System.Collections;

namespace Sage.Data.File
{
    /// <summary>
    /// Summary description for FileContext.
    /// </summary>
    public class FileContext : ICloneable, IEnumerable
    {
        private Stack _context;

        public FileContext()
        {
            _context = new Stack();
        }

        /// <summary>
        /// Copies the stack, so a clone keeps a snapshot while the walk goes on pushing and
        /// popping.
        /// </summary>
        public FileContext Clone()
        {
            FileContext newContext = (FileContext)this.MemberwiseClone();
            newContext._context = (Stack)_context.Clone();
            return newContext;
        }

        object ICloneable.Clone()
        {
            return Clone();
        }

        public IEnumerator GetEnumerator()
        {
            return _context.GetEnumerator();
        }

        /// <summary>
        /// Enumerates the other context from its top, counting nodes until it reaches one also held
        /// here, then returns a clone of the other with those nodes popped. For example, other
        /// root,a,b,f against this root,a,c gives root,a. Returns null when the two share no node.
        /// </summary>
        public FileContext Intersect( FileContext context )
        {
            IFileSystemNode last = null;
            int levelsOfMatch = 0;
            foreach( IFileSystemNode n in context )
            {
                if( _context.Contains( n ) )
                {
                    last = n;
                    break;
                }
                ++levelsOfMatch;
            }
            if( last == null )
            {
                return null;
            }
            FileContext trunk = context.Clone();
            for( ; levelsOfMatch > 0; levelsOfMatch-- )
            {
                trunk.Pop();
            }
            return trunk;
        }

        public int Depth
        {
            get
            {
                return _context.Count;
            }
        }

        public IFileSystemNode Node
        {
            get
            {
                // Stack.Peek throws on an empty context.
                return _context.Peek() as IFileSystemNode;
            }
        }

        /// <summary>
        /// Needs at least two nodes on the stack. With only one, the Peek after the Pop throws.
        /// </summary>
        public IFileSystemNode ParentNode()
        {
            object tmp = _context.Pop();
            object parent = _context.Peek();
            _context.Push( tmp );
            return parent as IFileSystemNode;
        }

        public VolumeNode Volume
        {
            get
            {
                return Node as VolumeNode;
            }
        }

        public DirectoryNode Directory
        {
            get
            {
                return Node as DirectoryNode;
            }
        }

        public DataFileNode DataFile
        {
            get
            {
                return Node as DataFileNode;
            }
        }

        public FileNode File
        {
            get
            {
                return Node as FileNode;
            }
        }

        public void Push( IFileSystemNode node )
        {
            _context.Push( node );
        }

        public IFileSystemNode Pop()
        {
            return _context.Pop() as IFileSystemNode;
        }
    }
}
