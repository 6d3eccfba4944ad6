using System.Collections;

namespace Sage.Data.File
{
	/// <summary>Static class for removing non-representative nodes from a FileSet.</summary>
	/// <remarks>The ReflectionNodes for FileSet are the root-most nodes upon which no non-virtual operations occur.</remarks>
	public class ReflectionNodes
	{
		/// <summary>Reflection nodes are the root-most nodes for a given set upon which no non-virtual operations occur.</summary>
		/// <remarks>For example, the directory tree:
		/// c:/1/2/3,
		/// c:/1/2/4,
		/// c:/1/5,
		/// where the non-virtual operations occur in c:/1/2,
		/// would be {4,5}, since 4 is 1st level true node, and 5 is a 2nd level true node.
		/// </remarks>
		public static IFileSystemNode[] Find(FileSet files)
		{
			TransformVisitor visitor = new TransformVisitor();
			files.Walk(visitor);
			return visitor.Nodes;
		}
		
		private class TransformVisitor: IFileTreeVisitor
		{
			ArrayList _reflections = new ArrayList();
			public IFileSystemNode[] Nodes
			{
				get
				{
					IFileSystemNode[] results = new IFileSystemNode[_reflections.Count];
					for (int i = 0; i < results.Length; i++)
						results[i] = ((FileContext)_reflections[i]).Node;
					return results;
				}
			}
			private void Add(FileContext context)
			{
				// A new context that intersects an existing reflection replaces it with the
				// intersection, so the root-most common nodes are kept. Only the first
				// intersection is merged.
				foreach (FileContext ref_context in _reflections)
				{
					FileContext rev_context = ref_context.Intersect(context);
					if (rev_context != null)
					{
						_reflections.Remove(ref_context);
						_reflections.Add(rev_context);
						return;
					}
				}
				_reflections.Add(context.Clone());
			}
			
			// Sets to true in attribute table contains the key, false does not.
			private bool ShouldSkip(IFileSystemNode node)
			{
				return node.FlagAttribute("SKIP");
			}
			
			private bool IsVirtual(IFileSystemNode node)
			{
				return node.FlagAttribute("VIRTUAL");
			}
			
			private bool HasNonVirtualChildren(DirectoryNode node)
			{
				foreach (IFileSystemNode child in node)
				{
					if (!ShouldSkip(child) && !IsVirtual(child))
						return true;
				}
				return false;
			}
			
			public bool VisitVolume_Begin(FileContext context)
			{
				string i = context.Volume.ID;
				
				if (ShouldSkip(context.Node))
					return false;
				
				// The walk stops at the first level that has live children. Deeper levels are not
				// searched.
				if (HasNonVirtualChildren(context.Directory))
				{
					Add(context);
					return false;
				}
				
				return true;
			}
			public void VisitVolume_End(FileContext context) {}
			
			public bool VisitDirectory_Begin(FileContext context)
			{
				if (ShouldSkip(context.Node))
					return false;
				
				if (HasNonVirtualChildren(context.Directory))
				{
					Add(context);
					return false;
				}
				
				return true;
			}
			public void VisitDirectory_End(FileContext context) {}
				
			/// <summary>
			/// Data files are never entered, so their inner directories are never taken as
			/// reflections.
			/// </summary>
			public bool VisitDataFile_Begin(FileContext context) {return false;}
			public void VisitDataFile_End(FileContext context) {}
			public void VisitFile(FileContext context) {}
		}		
	}
}
