/*
 * Leaf node for a plain file, holding its name and an attribute table and stored in its parent
 * under its base name plus extension.
 */
using System;
using System.Collections;

namespace Sage.Data.File
{
    /// <summary>
    /// Summary description for FileNode.
    /// </summary>
    public class FileNode : IFileSystemNode
    {
        private FileSystemName _name;
        private Hashtable _attrs;

        public FileNode( string name )
            : this( new FileSystemName( name ) )
        {
        }

        /// <summary>
        /// Rejects names with no base name or extension, the opposite of DirectoryNode's check.
        /// </summary>
        public FileNode( FileSystemName name )
        {
            if( name.BasenameExt == string.Empty )
            {
                throw new System.ArgumentException(
                    "Name must be a file, basename and optional extension are required." );
            }
            _name = name;
            _attrs = new Hashtable();
        }

        public string ID
        {
            get
            {
                return _name.BasenameExt;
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
        /// The visitor sees the file once, with the file on top of the context. There is no
        /// Begin/End pair because a file has no children.
        /// </summary>
        public void Walk( FileContext context, IFileTreeVisitor visitor )
        {
            context.Push( this );
            visitor.VisitFile( context );
            context.Pop();
        }
    }
}
