using System;
using System.Collections;

namespace Sage.Data.File
{
	/// <summary>Static class for converting ambiguous FileNodes to honest DataFileNodes.</summary>
	public class DataFileTransform
	{
		/// <summary>Scans the given FileSet for DataFileNodes or FileNodes that are really paths to DataFs.
		/// The names will be converted to their logical value, so that c:\abc\123.dvl\123.dvl becomes c:\abc\123.dvl</summary>
		public static void Execute(FileSet files)
		{
			TransformVisitor visitor = new TransformVisitor();
			files.Walk(visitor);
			
			foreach (TransformNode tf in visitor.Nodes)
			{
				// The context stack is popped innermost first: the DATA directory, then its
				// parent, then the directory above that.
				DirectoryNode datadir = (DirectoryNode)tf.Context.Pop(); // ex: c:\abc\123.dvl\DATA
				DirectoryNode dataDir = (DirectoryNode)tf.Context.Pop(); // ex: c:\abc
				DirectoryNode wksDir = (DirectoryNode)tf.Context.Pop(); // ex: c:/
				
				DataFileNode newDataDir = new DataFileNode(tf.Name,datadir); // ex: c:\abc\123.dvl
				
				// Attributes are not copied in the above method.
				FileNode oldDataDir = (FileNode)wksDir[newDataDir.ID];	// NOT NULL for DVM with TS.CTL
				
				if (oldDataDir != null)
				{
					// Hack: use System.IDictionary[Entry]
					IDictionaryEnumerator dictEnum = oldDataDir.Attributes.GetEnumerator();
					while(dictEnum.MoveNext())
						newDataDir.Attributes.Add(dictEnum.Key,dictEnum.Value);
				}
				
				// Remove the old nodes:
				dataDir.Remove(datadir.ID); 
				// The parent is removed only once it is left empty, so other contents survive.
				wksDir.RemoveIfEmpty(dataDir.ID);
				
				// Insert into wksDir
				if (wksDir.Contains(newDataDir.ID))
					wksDir[newDataDir.ID] = newDataDir;
			}
		}
		
		private class TransformNode
		{
			public FileSystemName Name;
			public FileContext Context;
			public TransformNode(FileSystemName name, FileContext context) {Name = name; Context = context;} 
		}
		
		private class TransformVisitor: IFileTreeVisitor
		{
			public ArrayList Nodes = new ArrayList();
			
			public bool VisitVolume_Begin(FileContext context) {return true;}
			public void VisitVolume_End(FileContext context) {}

			public bool VisitDirectory_Begin(FileContext context)
			{
				// A depth of at least 3 is needed so that three directories can be popped from the
				// context later.
				if (context.Depth > 2)
				{
					FileSystemName localName = DataFileNode.NameFromDataDir(context.Directory.Name);
					// NameFromDataDir returns null for directories that aren't data directories,
					// and those are ignored.
					if (localName != null)
						Nodes.Add(new TransformNode(localName,context.Clone()));
				}
				return true;
			}
			public void VisitDirectory_End(FileContext context) {}
			
			public bool VisitDataFile_Begin(FileContext context) {return true;}
			public void VisitDataFile_End(FileContext context) {}
			
			// Don't bother checking for this here - dataDirFromName will do it.
			public void VisitFile(FileContext context) {}
		}
	}
}
