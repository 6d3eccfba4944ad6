using System;

namespace Sage.Data.File
{
	/// <summary>Static class for computing the difference union for two sets of files, and combining them.</summary>
	public class DifferenceUnion
	{
		/// <summary>
		/// Computes the difference union of two <see cref="FileSet"/>s and returns a unary <see cref="FileSet"/>
		/// consisting of those differences.
		/// </summary>
		/// <param name="A">A FileSet A.</param>
		/// <param name="B">A FileSet B.</param>		
		/// <returns>A unary FileSet containing the differences between A and B</returns>
		public static FileSet Execute(FileSet A, FileSet B)
		{ 	
			UnionVisitor visitor = new UnionVisitor();
			// The same visitor walks both sets, and Current labels which side each node came from.
			visitor.Current = Differences.A;
			A.Walk(visitor);
			visitor.Current = Differences.B;
			B.Walk(visitor);
			
			if (visitor.HasDataFiles)
				DataFileTransform.Execute(visitor.Files);
			
			return visitor.Files;
		}
		
		private class UnionVisitor : IFileTreeVisitor
		{
			public bool HasDataFiles;
			public FileSet Files = new FileSet();
			public Differences Current;
			
			private void Add(IFileSystemNode node)
			{
				IFileSystemNode fNode = Files.Add(node.Name.FullName);
				// A copy of each side's attributes is stored under "A" or "B", so both sides can
				// be compared later.
				fNode.Attributes[Current.ToString("G")] = node.Attributes.Clone();
				
				Differences differences =  Current;
				
				if (fNode.Attributes.Contains("DIFFERENCES"))
					differences |= (Differences)fNode.Attributes["DIFFERENCES"];
				
				fNode.Attributes["DIFFERENCES"] = differences;
			}

			public bool VisitVolume_Begin(FileContext context)
			{
				// Virtual volumes and directories are left out, but virtual files are still added.
				if (context.Node.FlagAttribute("VIRTUAL") == false)
					Add(context.Node);
				return true;
			}
			
			public void VisitVolume_End(FileContext context) {}
			
			public bool VisitDirectory_Begin(FileContext context)
			{
				if (context.Node.FlagAttribute("VIRTUAL") == false)
					Add(context.Node);
				return true;
			}
			public void VisitDirectory_End(FileContext context) {}
			public bool VisitDataFile_Begin(FileContext context)
			{
				HasDataFiles = true;
				Add(context.Node);
				return true;
			}
			public void VisitDataFile_End(FileContext context) {}
			public void VisitFile(FileContext context)
			{
				Add(context.Node);
			}
		}
	}
}
