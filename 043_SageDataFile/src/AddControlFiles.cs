using System.IO;

namespace Sage.Data.File
{
	/// <summary>Utility for inserting control files from the filesystem into the given set.</summary>
	/// <remarks>If control files do not exist for an existing dvl/dvm, they are not created.</remarks>
	public class AddControlFiles
	{
		/// <summary>Inserts control files from the filesystem into the given FileSet,
		/// and returns an array of the nodes that were inserted.</summary>
		public static IFileSystemNode[] Execute(FileSet files)
		{
			IFileSystemNode[] dataNodes = files.MatchAll(Match.DataFileNode);
			FileSet controls = new FileSet();
			
			foreach (IFileSystemNode dataNode in dataNodes)
			{
				FileSystemName ctlName = dataNode.Name.Clone();
				// The control file sits next to the data file under the fixed name "TS.CTL".
				ctlName.BasenameExt = "TS.CTL";
				
				if (System.IO.File.Exists(ctlName.FullName))
				{
					// Control files already in the set are not added again, so they don't appear
					// in the returned array.
					IFileSystemNode ctlNode = files.Find(ctlName);
					if (ctlNode == null)
						controls.Add(ctlName);
				}
			}
			
			PopulationTransform populate = new PopulationTransform();
			// Populating the directories comes first. DataFileTransform then folds the data
			// directories into data file nodes before they are merged into files.
			populate.Execute(controls);
			DataFileTransform.Execute(controls);
			
			IFileSystemNode[] controlNodes = controls.Match(Match.Or(new FileContextMatch[]{Match.DataFileNode,Match.FileNode}));
			files.AddRange(controlNodes);
			return controlNodes;
		}
	}
}
