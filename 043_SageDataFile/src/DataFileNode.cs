/*
 * Models a data file paired with a data directory, which lives under a PVData folder beside the
 * file and is named from the file's base name and extension joined by an underscore. Static
 * helpers convert between a file name and its data directory in both directions and test whether a
 * path lies inside PVData. Each node owns the DirectoryNode for its data directory. Enumeration
 * and walking pass through that directory, so its children appear as the data file's contents.
 */
using System;
using System.Collections;
using System.IO;

namespace Sage.Data.File
{
    /// <summary>
    /// Summary description for DataFileNode.
    /// </summary>
    public class DataFileNode : IFileSystemNode, IEnumerable
    {
        public const string PVData = "PVData";

        private FileSystemName _name;
        private DirectoryNode _data;
        private Hashtable _attrs;

        /// <summary>
        /// The extension's leading dots are trimmed. For example, base name rep and extension .dat
        /// give PVData\rep_dat\ appended to the file's path, and the trailing separator makes the
        /// result a directory name.
        /// </summary>
        public static FileSystemName DataDirFromName( FileSystemName name )
        {
            string dataDir = string.Format( "{0}_{1}{2}",
                name.Basename, name.Extension.TrimStart( new char[] { '.' } ), System.IO.Path.DirectorySeparatorChar );
            return new FileSystemName( name.Path + System.IO.Path.Combine( PVData, dataDir ) );
        }

        /// <summary>
        /// Finds the first directory matching PVData and returns only the two-level relative name
        /// PVData\&lt;next directory&gt;, not a full path. Returns null when PVData is absent or is
        /// the last directory.
        /// </summary>
        public static FileSystemName DataDirFromPath( FileSystemName path )
        {
            string[] dirs = path.Directories;
            if( dirs.Length > 1 )
            {
                int index = -1;
                for( int i = 0; i < dirs.Length; i++ )
                {
                    if( FileSystemName.Compare( dirs[i], PVData ) )
                    {
                        index = i;
                        break;
                    }
                }
                if( index != -1 && index + 1 < dirs.Length )
                {
                    string tmpPath = Path.Combine( dirs[index], dirs[index + 1] );
                    return FileSystemName.CreateDirectoryName( tmpPath );
                }
            }
            return null;
        }

        /// <summary>
        /// Inverse of DataDirFromName. The last directory must sit directly under PVData and is
        /// split at its last underscore, so rep_v2_dat gives base name rep_v2 and extension dat.
        /// The directories above PVData become the path. Returns null if the name does not have
        /// this shape.
        /// </summary>
        public static FileSystemName NameFromDataDir( FileSystemName dir )
        {
            string[] dirs = dir.Directories;
            if( dirs.Length > 1 && FileSystemName.Compare( dirs[dirs.Length - 2], PVData ) )
            {
                string name = dirs[dirs.Length - 1];
                int iRightUnderscore = name.LastIndexOf( '_' );
                if( iRightUnderscore != -1 )
                {
                    string tmp = FileSystemName.CombineDirectories( null, dirs, 0, dirs.Length - 2 );
                    string b = name.Substring( 0, iRightUnderscore );
                    string e = name.Substring( iRightUnderscore + 1 );
                    string tmpPath = FileSystemName.MakePath( dir.Volume, tmp, b, e );
                    return new FileSystemName( tmpPath );
                }
            }
            return null;
        }

        /// <summary>
        /// This is a case-insensitive substring test on the full name, so a path containing PVData
        /// anywhere, even inside a longer folder or file name, counts.
        /// </summary>
        public static bool PartOfDataDir( FileSystemName input )
        {
            string inputStr = input.FullName;
            inputStr = inputStr.ToUpper();
            int index = inputStr.IndexOf( PVData.ToUpper() );
            if( index == -1 )
            {
                return false;
            }

            return true;
        }

        public DataFileNode( string name )
            : this( new FileSystemName( name ) )
        {
        }

        public DataFileNode( string name, DirectoryNode dataDir )
            : this( new FileSystemName( name ), dataDir )
        {
        }

        public DataFileNode( FileSystemName name )
            : this( name, null )
        {
        }

        /// <summary>
        /// A supplied data directory must have the name derived from the file name, otherwise
        /// ArgumentException is thrown. When none is given, an empty one is created under that
        /// name.
        /// </summary>
        public DataFileNode( FileSystemName name, DirectoryNode dataDir )
        {
            _name = name;
            if( dataDir == null )
            {
                _data = new DirectoryNode( DataDirName );
            }
            else
            {
                if( dataDir.Name != DataDirName )
                {
                    throw new System.ArgumentException( "Data directory must match data file name." );
                }
                _data = dataDir;
            }
            _attrs = new Hashtable();
        }

        private FileSystemName DataDirName
        {
            get
            {
                return DataDirFromName( _name );
            }
        }

        public DirectoryNode Data
        {
            get
            {
                return _data;
            }
        }

        /// <summary>
        /// This is the PVData folder next to the file, not this file's own data directory beneath
        /// it.
        /// </summary>
        public string PVDataDir
        {
            get
            {
                return string.Format( "{0}{1}", _name.Path, PVData );
            }
        }

        /// <summary>
        /// Base name plus extension. This is the key under which the node is stored in its parent
        /// DirectoryNode.
        /// </summary>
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
            // A missing flag reads as false. A value under the key that is not a bool makes the
            // cast throw.
            return ( _attrs[attr] != null && (bool)oFlag );
        }

        /// <summary>
        /// The data directory is walked, and VisitDataFile_End called, only when
        /// VisitDataFile_Begin returns true. The push and the pop always pair.
        /// </summary>
        public void Walk( FileContext context, IFileTreeVisitor visitor )
        {
            context.Push( this );
            if( visitor.VisitDataFile_Begin( context ) )
            {
                _data.Walk( context, visitor );
                visitor.VisitDataFile_End( context );
            }
            context.Pop();
        }

        public IEnumerator GetEnumerator()
        {
            return _data.GetEnumerator();
        }

        /// <summary>
        /// Starts from a fresh context with this node at its bottom. Match and MatchAll differ only
        /// in the flag passed to MatchVisitor.
        /// </summary>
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
