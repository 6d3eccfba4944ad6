using Sage.Data.File;

namespace Sage.Data.File.Utility
{
    /// <summary>
    /// This class holds static set operations on FileSet and has no instance state.
    /// </summary>
    public class Difference
    {
        /// <summary>
        /// Computes the difference between two file sets.
        /// </summary>
        /// <param name="left">Base fileset</param>
        /// <param name="right">Assigned fileset</param>
        /// <returns>A new, empty fileset.</returns>
        public static FileSet FileSets(FileSet left, FileSet right)
        {
            return new FileSet();
        }
    }
}
