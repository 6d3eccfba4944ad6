using System.IO;
using System.Collections;

namespace Sage.Data.File
{
	/// <summary>Utility for inserting siblings that intersect or continue the given set.</summary>
	/// <remarks>
	/// <para>AddAssociatedFiles returns an array of the nodes that were inserted into the fileset
	/// so that the caller may know which nodes were not present initially.</para>
	/// <para>The concept of a sibling file is one that shadows the given file, or continues the intersection.
	/// For example, the .PEE has a continuation file of the same name except with the PWT file type.</para>
	/// <para>The following rules are implemented below:
	/// For files ###.PEE, include ###.PWT.
	/// For files ###.PWT, include ###.PEE.
	/// </para>
	/// </remarks>
	public class AddAssociatedFiles
	{
		/// <summary>Inserts the named siblings from the filesystem into the given FileSet,
		/// and returns an array of nodes that were added.</summary>
		/// <returns>An array of nodes from the filesystem that were added for the given files.</returns>
		public static IFileSystemNode[] Execute(FileSet files)
		{
			// Cannot use match condition "Find" on the enumeration in files, since its changing.
			// Instead, the matching nodes are collected into arrays before any nodes are added.
			
			ArrayList addedList = new ArrayList();
			// Both lists are taken before any Add, because adding nodes while enumerating the set
			// would change it under the enumerator.
			IFileSystemNode[] pees = files.Match(Match.Extension(".PEE"));
			IFileSystemNode[] pwts = files.Match(Match.Extension(".PWT"));
			
			foreach (IFileSystemNode node in pees)
			{
				FileSystemName pwtName = node.Name.Clone();
				pwtName.Extension = ".PWT";
				// A sibling is added only when it exists on disk. A missing sibling is not
				// created.
				if (System.IO.File.Exists(pwtName.FullName) && !ContainsName(pwts, pwtName))
				{
					// Whether Add gives back an existing node when the sibling is already in the
					// set is decided by FileSet.
					IFileSystemNode addedNode = files.Add(pwtName);
					addedList.Add(addedNode);
				}
			}
			
			foreach (IFileSystemNode node in pwts)
			{
				FileSystemName peeName = node.Name.Clone();
				peeName.Extension = ".PEE";
				if (System.IO.File.Exists(peeName.FullName) && !ContainsName(pees, peeName))
				{
					IFileSystemNode addedNode = files.Add(peeName);
					addedList.Add(addedNode);
				}	
			}
			
			// An empty array results when no siblings exist.
			return addedList.ToArray(typeof(IFileSystemNode)) as IFileSystemNode[];
		}

		private static bool ContainsName(IFileSystemNode[] nodes, FileSystemName name)
		{
			foreach (IFileSystemNode n in nodes)
			{
				if (string.Compare(n.Name.FullName, name.FullName, true) == 0)
					return true;
			}
			return false;
		}
	}
}
