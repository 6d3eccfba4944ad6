using System;

namespace Sage.Data.File
{
    /// <summary>
    /// Summary description for AttributeUtils.
    /// </summary>
    public class AttributeUtils
    {
        /// <summary>
        /// Merges bits instead of replacing them. For example, an existing InUse plus a new
        /// Overwrite gives InUse | Overwrite. A stored value of another type makes the cast throw.
        /// </summary>
        public static void SetCondition( IFileSystemNode node, OpConditions conds )
        {
            // if condition already exists on node, combine it with the new conditions,
            // else set it
            if( node.Attributes.Contains( AttributeKeys.Conditions ) )
            {
                OpConditions oldCond = (OpConditions)node.Attributes[ AttributeKeys.Conditions ];
                oldCond |= conds;
                node.Attributes[ AttributeKeys.Conditions ] = oldCond;
            }
            else
            {
                node.Attributes[ AttributeKeys.Conditions ] = conds;
            }
        }

        /// <summary>
        /// Clears only the given bits. A node without the key is left as is, with no key added. If
        /// every bit is cleared, the key stays with a zero value.
        /// </summary>
        public static void ClearCondition( IFileSystemNode node, OpConditions conds )
        {
            // if condition exists and contains conds, remove it
            if( node.Attributes.Contains( AttributeKeys.Conditions ) )
            {
                OpConditions cond = (OpConditions)node.Attributes[ AttributeKeys.Conditions ];
                cond = cond & ~conds;
                node.Attributes[ AttributeKeys.Conditions ] = cond;
            }
        }
    }
}
