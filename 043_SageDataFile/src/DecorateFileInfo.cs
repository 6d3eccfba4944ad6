using System;
using System.IO;

namespace Sage.Data.File
{
	/// <summary>Static class for decorating filesystem nodes with the node and file size.</summary>
	public class DecorateFileInfo
	{
		// Note special case - if DataFileTransform visitor doesnt strip out dataday,
		// there is an exception on a non-skipped file...
		
		/// <summary>Compute and insert the size of each file in the given <see cref="FileSet"/>.
		/// If honorSkip is true, then do not compute the size of files whose "SKIP" attribute is true.</summary>
		public static void FileSize(FileSet files, bool honorSkip)
		{
			files.Walk(new FileSizeVisitor("FILE_SIZE",honorSkip));
		}
		
		/// <summary>Compute and insert the accumulated size of the files accessed by each node in the given <see cref="FileSet"/>,
		/// using the value in the "FILE_SIZE" attribute.
		/// If honorSkip is true, then do not accumulate the size of files whose "SKIP" attribute is true,
		/// and do not compute sizes for nodes whose "SKIP" attribute is true.</summary>
		public static void NodeSize(FileSet files, bool honorSkip)
		{
			files.Walk(new NodeSizeVisitor("FILE_SIZE","NODE_SIZE",honorSkip));
		}

		public static void CompressedNodeSize(FileSet files)
		{
			files.Walk(new NodeSizeVisitor("COMP_FILE_SIZE","COMP_NODE_SIZE",true));
		}
		
		private class FileSizeVisitor: IFileTreeVisitor
		{
			private string _sizeKey;
			private bool _honorSkip;
			private const ulong zero = 0;
			
			/// <summary>Computes and inserts file sizes for each file in the FileSet.
			/// If the honorSkip is true, files and nodes whose "SKIP" attribute is true will not be
			/// inspected, and no information will be decorated upon them.</summary>
			public FileSizeVisitor(string sizeKey, bool honorSkip)
			{
				_sizeKey = sizeKey;
				_honorSkip = honorSkip;
			}
			 
			private void DecorateNode(IFileSystemNode node)
			{
				// Virtual nodes don't exist on disk, so they get size zero instead of a FileInfo
				// lookup, which would throw.
				if (NotVirtual(node))
				{
					FileInfo info = new FileInfo(node.Name.FullName);
					node.Attributes[_sizeKey] = (ulong)info.Length;
				}
				else
					node.Attributes[_sizeKey] = zero;
			}

			private bool NoSkip(IFileSystemNode node)
			{
				// Skips only when honorSkip is set. With honorSkip false every node is visited.
				return !(_honorSkip && node.FlagAttribute("SKIP"));
			}
			
			private bool NotVirtual(IFileSystemNode node)
			{
				return !node.FlagAttribute("VIRTUAL");
			}

			public bool VisitVolume_Begin(FileContext context)
			{
				// Returning false stops the walk from entering a skipped volume or directory.
				return NoSkip(context.Node);
			}
			public void VisitVolume_End(FileContext context) {}
			
			public bool VisitDirectory_Begin(FileContext context)
			{
				return NoSkip(context.Node);
			}
			public void VisitDirectory_End(FileContext context) {}
			
			public bool VisitDataFile_Begin(FileContext context)
			{
				if (NoSkip(context.Node))
				{
					DecorateNode(context.Node);
					return true;
				}
				return false;
			}
			public void VisitDataFile_End(FileContext context) {}
			
			public void VisitFile(FileContext context)
			{
				if (NoSkip(context.Node))
					DecorateNode(context.Node);
			}
		}
		
		private class NodeSizeVisitor: IFileTreeVisitor
		{
			private string _fileSizeKey;
			private string _nodeSizeKey;
			private bool _honorSkip;
			private const ulong zero = 0;
			
			/// <summary>Computes and inserts node sizes for each node in the FileSet.
			/// If the honorSkip is true, files and nodes whose "SKIP" attribute is true will not be
			/// inspected, and no information will be decorated upon them.</summary>
			public NodeSizeVisitor(string fileSizeKey, string nodeSizeKey, bool honorSkip)
			{
				_fileSizeKey = fileSizeKey;
				_nodeSizeKey = nodeSizeKey;
				_honorSkip = honorSkip;
			}
			
			private void DecorateContext(FileContext context)
			{
				ulong fileSize;
				
				// Uses the cached file size when one exists. Otherwise the size is read from disk
				// and cached, which throws if the file is missing.
				if (context.Node.Attributes.Contains(_fileSizeKey) == true)
					fileSize = (ulong)context.Node.Attributes[_fileSizeKey];
				else
				{
					FileInfo info = new FileInfo(context.Node.Name.FullName);
					fileSize = (ulong)info.Length;
					context.Node.Attributes[_fileSizeKey] = fileSize;
				}
				
				// Adds the file size to every node in the context, so each parent directory and
				// the volume end up with the total below them.
				foreach (IFileSystemNode node in context)
					DecorateNode(node,fileSize);
			}
			
			private void DecorateNode(IFileSystemNode node, ulong size)
			{
				// The unboxing cast needs the parent's node size to have been set to zero on the
				// way down, which the Begin visits do.
				ulong nodeSize = (ulong)node.Attributes[_nodeSizeKey];
				nodeSize += size;
				node.Attributes[_nodeSizeKey] = nodeSize;
			}
			
			private void ZeroNodeSize(IFileSystemNode node)
			{
				node.Attributes[_nodeSizeKey] = zero;
			}
			
			private bool NoSkip(IFileSystemNode node)
			{
				return !(_honorSkip && node.FlagAttribute("SKIP"));
			}
			
			private bool NotVirtual(IFileSystemNode node)
			{
				return !node.FlagAttribute("VIRTUAL");
			}

			public bool VisitVolume_Begin(FileContext context)
			{
				// The volume is zeroed even when skipped, so readers of its NODE_SIZE find a
				// value.
				ZeroNodeSize(context.Node);
				return NoSkip(context.Node);
			}
			public void VisitVolume_End(FileContext context) {}
			
			public bool VisitDirectory_Begin(FileContext context)
			{
				if (NoSkip(context.Node))
				{
					ZeroNodeSize(context.Node);
					return true;
				}
				return false;
			}
			public void VisitDirectory_End(FileContext context) {}
			
			public bool VisitDataFile_Begin(FileContext context)
			{
				if (NoSkip(context.Node))
				{
					ZeroNodeSize(context.Node);
					DecorateContext(context);
					return true;
				}
				return false;
			}
			public void VisitDataFile_End(FileContext context) {}
			
			public void VisitFile(FileContext context)
			{
				if (NoSkip(context.Node))
				{
					// The node is zeroed first, so a repeat walk doesn't add to the total of the
					// last pass.
					ZeroNodeSize(context.Node);
					DecorateContext(context);
				}
			}
		}
	}
}
