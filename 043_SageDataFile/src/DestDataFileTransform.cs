using System.Collections;

namespace Sage.Data.File
{
	/// <summary>Static class for converting ambiguous FileNodes to honest DataFileNodes.</summary>
	public class DestDataFileTransform
	{
		/// <summary>Scans the given FileSet for DataFileNodes or FileNodes that are really paths to DataFs.
		/// The names will be converted to their logical value, so that c:\abc\123.dvl\123.dvl becomes c:\abc\123.dvl</summary>
		public static void Execute(FileSet files)
		{
			TransformVisitor visitor = new TransformVisitor();
			files.Walk(visitor);
			
			foreach (TransformNode tf in visitor.Nodes)
			{
				DirectoryNode datadir = (DirectoryNode)tf.Context.Pop(); // ex: c:\abc\123.dvl\DATA
				DirectoryNode dataDir = (DirectoryNode)tf.Context.Pop(); // ex: c:\abc
				DirectoryNode wksDir = (DirectoryNode)tf.Context.Pop(); // ex: c:/
				
				DataFileNode newDataDir = new DataFileNode(tf.Name,datadir); // ex: c:\abc\123.dvl
				
				// Remove the loose file and it's neighbor directory
				dataDir.Remove(datadir.ID); // Remove node's neighbor directory named DATA
				wksDir.RemoveIfEmpty(dataDir.ID); // If neighbor directory's empty, remove it from its parent.
				
				// Attributes are not copied in the above method.
				IFileSystemNode oldDataDir = wksDir[newDataDir.ID]; //should not be NULL, contains loose file newDataDir
				
				// Every attribute is copied, including "SOURCE", which is removed later by the
				// clean-up walk.
				foreach (DictionaryEntry entry in oldDataDir.Attributes)
					newDataDir.Attributes[entry.Key] = entry.Value;
				
				if (oldDataDir.Attributes["SOURCE"] is IFileSystemNode sourceNode)
					sourceNode.Attributes["DESTINATION"] = newDataDir; //New node has local name; attributes transferred
				
				wksDir[newDataDir.ID] = newDataDir; //Old node destroyed
			}
			
			// Clean up:
			DestDataFileTransform.RemoveAttributes visitor2 = new RemoveAttributes("SOURCE");
			// SOURCE is only needed to relink the nodes above, so it is removed from every node
			// once that is done.
			files.Walk(visitor2);
		}
		
		private class RemoveAttributes : Sage.Data.File.IFileTreeVisitor
		{
			private object key;
			public RemoveAttributes(object k) {key = k;}
			public bool VisitVolume_Begin(FileContext context)
			{
				context.Node.Attributes.Remove(key);
				return true;
			}
			public void VisitVolume_End(FileContext context) {}
			public bool VisitDirectory_Begin(FileContext context)
			{
				context.Node.Attributes.Remove(key);
				return true;
			}
			public void VisitDirectory_End(FileContext context) {}
			public bool VisitDataFile_Begin(FileContext context)
			{
				context.Node.Attributes.Remove(key);
				return true;
			}
			public void VisitDataFile_End(FileContext context) {}
			public void VisitFile(FileContext context)
			{
				context.Node.Attributes.Remove(key);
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
				if (context.Depth > 2)
				{
					FileSystemName localName = DataFileNode.NameFromDataDir(context.Directory.Name);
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
