/*
 * Predicates over the current node of a FileContext, used to filter walks through Match and
 * MatchAll. Match is a factory of ready-made predicates. The Match classes test context.Node for a
 * boolean flag attribute, a runtime type, a set of condition bits or an extension, and MatchOr
 * accepts a node when any of its inner predicates does.
 */
using System;

namespace Sage.Data.File
{
    /// <summary>
    /// Summary description for FileContextMatch.
    /// </summary>
    public abstract class FileContextMatch
    {
        public abstract bool IsMatch( FileContext context );
    }

    public class Match
    {
        public static FileContextMatch FlagAttribute( string attr, bool val )
        {
            return new MatchFlagAttribute( attr, val );
        }

        public static FileContextMatch NodeType( System.Type type )
        {
            return new MatchNodeType( type );
        }

        public static FileContextMatch Conditions( OpConditions conds )
        {
            return new MatchConditions( conds );
        }

        public static FileContextMatch Or( params FileContextMatch[] matches )
        {
            return new MatchOr( matches );
        }

        public static FileContextMatch Extension( string ext )
        {
            return new MatchExtension( ext );
        }

        /// <summary>
        /// Matches nodes whose Virtual flag is false or absent, which excludes folders that
        /// EnsureParent created only to fill in a path.
        /// </summary>
        public static FileContextMatch NonVirtual
        {
            get
            {
                return new MatchFlagAttribute();
            }
        }

        public static FileContextMatch NoSkip
        {
            get
            {
                return new MatchFlagAttribute( AttributeKeys.SkipFlag, false );
            }
        }

        /// <summary>
        /// Matches FileNode and its subclasses. DataFileNode and DirectoryNode do not derive from
        /// it, so they never match.
        /// </summary>
        public static FileContextMatch FileNode
        {
            get
            {
                return new MatchNodeType();
            }
        }

        public static FileContextMatch DataFileNode
        {
            get
            {
                return new MatchNodeType( typeof( DataFileNode ) );
            }
        }

        public static FileContextMatch DirectoryNode
        {
            get
            {
                return new MatchNodeType( typeof( DirectoryNode ) );
            }
        }

        public static FileContextMatch InUseCondition
        {
            get
            {
                return new MatchConditions( OpConditions.InUse );
            }
        }

        public static FileContextMatch OverwriteCondition
        {
            get
            {
                return new MatchConditions( OpConditions.Overwrite );
            }
        }

        public static FileContextMatch CorruptDataCondition
        {
            get
            {
                return new MatchConditions( OpConditions.CorruptData );
            }
        }

        public static FileContextMatch FreeSpaceCondition
        {
            get
            {
                return new MatchConditions( OpConditions.FreeSpace );
            }
        }
    }

    public class MatchFlagAttribute : FileContextMatch
    {
        private string _attr;
        private bool _val;

        public MatchFlagAttribute()
            : this( AttributeKeys.Virtual, false )
        {
        }

        public MatchFlagAttribute( string attr )
            : this( attr, true )
        {
        }

        public MatchFlagAttribute( string attr, bool val )
        {
            _attr = attr;
            _val = val;
        }

        /// <summary>
        /// An absent flag reads as false, so a predicate built with val false also matches nodes
        /// that lack the attribute.
        /// </summary>
        public override bool IsMatch( FileContext context )
        {
            return ( context.Node.FlagAttribute( _attr ) == _val );
        }
    }

    public class MatchNodeType : FileContextMatch
    {
        private System.Type _type;

        public MatchNodeType()
            : this( typeof( FileNode ) )
        {
        }

        public MatchNodeType( System.Type type )
        {
            _type = type;
        }

        public override bool IsMatch( FileContext context )
        {
            return _type.IsInstanceOfType( context.Node );
        }
    }

    public class MatchConditions : FileContextMatch
    {
        private OpConditions _conds;

        public MatchConditions( OpConditions conds )
        {
            _conds = conds;
        }

        /// <summary>
        /// True only when every requested bit is set. Asking for InUse|Overwrite fails on a node
        /// that has only InUse. A missing value gives false, a value that is not OpConditions gives
        /// false through the catch, and requesting no bits matches any node that has the attribute
        /// at all.
        /// </summary>
        public override bool IsMatch( FileContext context )
        {
            try
            {
                object result = context.Node.Attributes[AttributeKeys.Conditions];
                if( result != null )
                {
                    OpConditions resCond = (OpConditions)result;
                    return ( _conds & resCond ) == _conds;
                }
                else
                {
                    return false;
                }
            }
            catch
            {
                return false;
            }
        }
    }

    public class MatchOr : FileContextMatch
    {
        private FileContextMatch[] _matches;

        public MatchOr( FileContextMatch[] matches )
        {
            _matches = matches;
        }

        /// <summary>
        /// Stops at the first predicate that matches. An empty list matches nothing.
        /// </summary>
        public override bool IsMatch( FileContext context )
        {
            foreach( FileContextMatch m in _matches )
            {
                if( m.IsMatch( context ) )
                {
                    return true;
                }
            }

            return false;
        }
    }

    public class MatchExtension : FileContextMatch
    {
        private string _ext;

        public MatchExtension( string ext )
        {
            _ext = ext;
        }

        /// <summary>
        /// Applies to every node type. A DirectoryNode's name has no extension, as its constructor
        /// requires.
        /// </summary>
        public override bool IsMatch( FileContext context )
        {
            return FileSystemName.Compare( _ext, context.Node.Name.Extension );
        }
    }
}
