using System.IO;

namespace Sage.Data.File
{
	/// <summary>Tranformer for adding neighboring directory contents by anomolous directory scanning.</summary>
	/// <remarks>
	/// <para>For given dvm/dvl nodes (that are represented as plain directories),
	/// the scanner may be updated to include their neighboring directories by scanning them.</para>
	/// <para>The FileSet must contain appropriate DataFileNodes for this transformation to recognize those directories.</para>
	/// </remarks>
	public class PopulationTransform
	{
		private FileSystemScanner _scanner;
		public PopulationTransform()
		{
			_scanner = new FileSystemScanner();
		}
		
		/// <summary>Re-executes the given FileSet through the supplied FileSystemScanner,
		/// automatically including any neighboring directories containing the dvm/dvl directory</summary>
		public void Execute(FileSet files)
		{
			TransformVisitor visitor = new TransformVisitor(_scanner);
			files.Walk(visitor);
			visitor.Scan(ref files);
		}
		
		public FileSystemScanner Scanner {get{return _scanner;}}
		
		private class TransformVisitor : IFileTreeVisitor
		{
			FileSystemScanner _scanner;
			
			public TransformVisitor(FileSystemScanner scanner)
			{
				_scanner = scanner;
				// The scanner is shared with PopulationTransform, so any earlier include list is
				// cleared before new paths are collected.
				_scanner.Clear();
			}
			
			public void Scan(ref FileSet files)
			{
				_scanner.Execute(ref files);
			}

			public bool VisitVolume_Begin(FileContext context) {return true;}
			public void VisitVolume_End(FileContext context) {}

			public bool VisitDirectory_Begin(FileContext context) {return true;}
			public void VisitDirectory_End(FileContext context) {}
			
			public bool VisitDataFile_Begin(FileContext context) {return true;}
			public void VisitDataFile_End(FileContext context) {}
			
			public void VisitFile(FileContext context)
			{
				FileSystemName dataDir = DataFileNode.DataDirFromName(context.Node.Name);
				// Only data directories that exist on disk are scanned, so plain files add
				// nothing.
				if (System.IO.Directory.Exists(dataDir.Path))
				{
					// "**" is the include pattern used here to take in the whole data directory
					// tree.
					dataDir.BasenameExt = "**";
					_scanner.Include.Add(dataDir.FullName);
				}
			}
		}
	}
}
