using System;
using System.IO;
using System.ComponentModel;

namespace Sage.Data.File
{
	
	/// <summary>Base class for operations that scan both source and destination roots.</summary>
	public abstract class WithDestOperation: ScannerOperation
	{
		/// <summary>The final <see cref="FileSet"/> of destination files installed by this operation.</summary>
		public FileSet _destFiles = null;
		
		/// <summary>The directory synchronized with this operation's <see cref="ScannerOperation.RootDirectory"/>.</summary>
		private string _destination = string.Empty;
		
		/// <summary>
		/// Counts source nodes finished so far, so progress can be reported as a fraction of
		/// _totSrcNodes while the destination files are built.
		/// </summary>
		private int _curSrcNodes = 0;
		private int _totSrcNodes = 0;
		private string _CurrentOperationStatusMessage = string.Empty;
		
		/// <summary>Creates a new operation with an empty <see cref="Destination"/>.</summary>
		public WithDestOperation(): base() {}
		
		/// <summary>A property that specifies the directory synchronized with the source files.</summary>
		[Browsable(false)]
		public string Destination
		{
			get {return _destination;}
			// A null value is stored as string.Empty, so the empty check in CreateAndInitDestFiles
			// also covers null. A rejected change leaves the old destination in place.
			set {if (this.OnDestinationChanging(value))
					_destination = (value == null) ? string.Empty : value;}
		}
		
		/// <summary>Called before the <see cref="Destination"/> for this operation changes.
		/// Returns true to allow the change, or false to reject it.</summary>
		protected virtual bool OnDestinationChanging(string newVal)
		{
			// Throws away the cached destination set, so the next ComputeDestinationFiles rebuilds
			// it against the new destination.
			this.InvalidateDestinationFiles();
			return true;
		}
		
		// Override this function if you support multiple destinations:
		protected override void InvalidateDestinationFiles()
		{
			// The old set is cleared before the reference is dropped, so anything still holding it
			// sees it empty rather than stale.
			if (_destFiles != null)
				_destFiles.Clear();
			
			_destFiles = null;
		}
		
		public override FileSet ComputeDestinationFiles()
		{
			return this.ComputeDestinationFiles("Initializing destination files.");
		}
		
		public FileSet ComputeDestinationFiles(string statusMsg)
		{
			// The destination set is built lazily once and cached. Later calls return the same set
			// until it is invalidated, and the status message is then ignored.
			if (_destFiles == null)
				CreateAndInitDestFiles(statusMsg);
			
			return _destFiles;
		}
		
		protected virtual void CreateAndInitDestFiles(string statusMsg)
		{
			// Fails rather than build destination paths with no root.
			if (this.Destination == string.Empty)
				throw new ApplicationException("Cannot create DestinationFiles if Destination has not been set.");
			
			InitDestNodes destNodes = this.CreateInitDestNodes();
			// The progress handlers and the status message must be in place before Execute runs,
			// because they report progress during it.
			destNodes.UpdateNodeOp += new UpdateNodeOpHandler(destNodes_UpdateNodeOp);
			_CurrentOperationStatusMessage = statusMsg;
			destNodes.AfterNodeOp += new NodeOpHandler(destNodes_AfterNodeOp);
			
			// May be string.Empty when the sources share no common base. InitDestNodes then
			// ignores it.
			destNodes.SourceBase = this.SourceBase();
			
			_destFiles = new FileSet();
			destNodes.DestinationFiles = _destFiles;
			destNodes.Destination = this.Destination;
			
			// Only file and data file nodes are mapped. Directories are not passed in.
			IFileSystemNode[] srcNodes = this.Files.Match(Match.Or(new FileContextMatch[]{Match.FileNode,Match.DataFileNode}));
			// Progress counters are reset per build, so a rebuild starts again at zero.
			_curSrcNodes = 0;
			_totSrcNodes = srcNodes.Length;
			
			destNodes.CancelableThread = this.CancelableThread;
			destNodes.Execute(false, srcNodes);
			// Reset runs after Execute, so the same destNodes object is not reused with leftover
			// state.
			destNodes.Reset();
			
			// Transform into data file sets of files and nodes are siblings
			DestDataFileTransform.Execute(_destFiles);
		}
		
		/// <summary>The base directory from which the source files were derived.
		/// The destination files should be computed relative to this location.
		/// If the files lie in mutually exclusive branches of the filesystem, string.Empty
		/// is returned, and <see cref="InitDestNodes"/> will ignore this base value
		/// in computing the destination files' paths.</summary>
		protected virtual string SourceBase()
		{
			
			string sourceBase = string.Empty;
			// Only the first reflection node is used as the base. When several exist, the rest are
			// ignored.
			IFileSystemNode[] refnodes = Sage.Data.File.ReflectionNodes.Find(this.Files);
			if (refnodes.Length > 0)
				sourceBase = refnodes[0].Name.Path;
			
			return sourceBase;
		}
		
		/// <summary>Override this method to return a subclass of InitDestNodes.</summary>
		protected virtual InitDestNodes CreateInitDestNodes()
		{
			return new InitDestNodes();
		}
		
		
		#region InitDestNodes Progress Updates
		
		// This scaling assumes that the InitDestNodes operation takes 3/4ers of
		// the time in Execute...
		
		private void destNodes_UpdateNodeOp(object sender, UpdateNodeOpEventArgs args)
		{
			// Maps nodes done over total nodes onto 0..75 percent. For example, 10 of 40 nodes
			// gives about 18.75. The overwrite check fills 75..100.
			ScaledProgress(_CurrentOperationStatusMessage,0,_totSrcNodes,0,75,_curSrcNodes);
		}
		
		private void destNodes_AfterNodeOp(object sender, NodeOpEventArgs args)
		{
			// This counter is read by the next UpdateNodeOp, so the bar lags one node behind.
			_curSrcNodes++;
		}
		
		#endregion
		
		#region Overwrite Condition
		
		protected override bool DoValidateOverwrite(bool revalidate)
		{
			// A revalidation reports no overwrite without checking the filesystem again.
			if (revalidate)	return false;
			
			string status = "Checking overwrite condition for destination files.";
			// Makes sure every source node has its "DESTINATION" attribute before the loop reads
			// it.
			this.ComputeDestinationFiles(status);
			
			bool result = false;
			
			// This part relies on the fact that ctlfiles are always skipped...
			IFileSystemNode[] srcNodes = this.Files.Match(Match.Or(new FileContextMatch[]{Match.FileNode,Match.DataFileNode}),Match.NoSkip,Match.NonVirtual);
			int progress,end;
			progress = 0;
			end = srcNodes.Length;
			foreach (IFileSystemNode srcNode in srcNodes)
			{
				IFileSystemNode destNode = srcNode.Attributes["DESTINATION"] as IFileSystemNode;
				ScaledProgress(status,0,end,75,100,++progress);
				// destNode is assumed non-null here. Every matched source node must have been
				// given a "DESTINATION" by InitDestNodes.
				if (System.IO.File.Exists(destNode.Name.FullName))
				{
					AttributeUtils.SetCondition(srcNode,OpConditions.Overwrite);
					AttributeUtils.SetCondition(destNode,OpConditions.Overwrite);
					// A file that already exists is skipped on both sides, so by default it is not
					// overwritten.
					srcNode.Attributes["SKIP"] = true;
					destNode.Attributes["SKIP"] = true;
					result = true;
				}
				else 
				{
					// A destination that doesn't exist yet is marked virtual, so the size and
					// in-use checks leave it alone.
					destNode.Attributes["VIRTUAL"] = true;
					AttributeUtils.ClearCondition(srcNode,OpConditions.Overwrite);
					AttributeUtils.ClearCondition(destNode,OpConditions.Overwrite);
				}
			}
			
			return result;
		}
		
		#endregion
		
		#region Destination Files In Use
		
		protected override bool DoValidateDestinationInUse(bool revalidate)
		{
			this.OnProgress("Checking for destination files in use...",0,100,0);
			IFileSystemNode[] inuseNodes;
			string status = "Checking in use state for destination files.";
			FileSet destFiles = this.ComputeDestinationFiles(status);
			// A revalidation only checks nodes already found in use. A first pass checks every
			// live destination file.
			if (revalidate)
				inuseNodes = destFiles.Match(Match.InUseCondition,Match.NoSkip,Match.NonVirtual);
			else
				inuseNodes = destFiles.Match(Match.Or(new FileContextMatch[]{Match.FileNode,Match.DataFileNode}),Match.NoSkip,Match.NonVirtual);
			
			int progress,end;
			progress = 0;
			// Each node gives two ticks, one before and one after the check, so end is twice the
			// node count.
			end = inuseNodes.Length * 2;
			
			bool result = false;
			
			foreach (IFileSystemNode node in inuseNodes)
			{
				// Ticks for the check...
				this.OnProgress(status,0,end,++progress);
				// ...and ticks for the node.
				bool inUse = Sage.Data.File.ValidateUtils.InUse(node.Name.FullName);
				this.OnProgress(status,0,end,++progress);
				if (inUse)
				{
					AttributeUtils.SetCondition(node,OpConditions.InUse);
					result = true;
				}
				else
					AttributeUtils.ClearCondition(node,OpConditions.InUse);
			}
			
			this.OnProgress("...finished checking for destination files in use.",0,100,100);
			return result;
		}
		
		#endregion
				
		#region Free Space
		
		public override void GetFreeSpaceValues(out ulong source, out ulong overwrite, out ulong free)
		{
			// The full source size is used, including skipped files, because NODE_SIZE of the root
			// is not used here.
			source = Files.Size;
			overwrite = 0;
			FileSet destNodes = this.ComputeDestinationFiles("Checking for available space.");
			IFileSystemNode[] overwriteNodes = destNodes.Match(Match.OverwriteCondition,Match.NoSkip);
			foreach (IFileSystemNode overNode in overwriteNodes)
				overwrite += (UInt64)overNode.Attributes["NODE_SIZE"];
			Sage.Data.File.ValidateUtils.FreeSpace(this._destination, out free);
		}
		
		protected override bool DoValidateFreeSpace(bool revalidate)
		{
			FileSet destFiles = this.ComputeDestinationFiles("Checking for available space.");
			
			if (revalidate == false)
			{
				// File sizes are read from disk only on the first pass. A revalidation reuses the
				// cached FILE_SIZE values.
				Sage.Data.File.DecorateFileInfo.FileSize(this.Files,false);
				Sage.Data.File.DecorateFileInfo.FileSize(destFiles,false);
			}
			
			// Node sizes are always summed again, because skip flags may have changed since the
			// last pass.
			Sage.Data.File.DecorateFileInfo.NodeSize(this.Files,false);
			Sage.Data.File.DecorateFileInfo.NodeSize(destFiles,false);
			
			return base.DoValidateFreeSpace(revalidate);
		}
		
		#endregion
		
		public override void SyncSourceSkipFlag()
		{
			// Walk down source files and copy skip from dest files:
			IFileSystemNode[] srcNodes = this.Files.Match(Match.Or(new FileContextMatch[]{Match.FileNode,Match.DataFileNode}));
			foreach (IFileSystemNode node in srcNodes)
			{
				IFileSystemNode destNode = node.Attributes["DESTINATION"] as IFileSystemNode;
				// Source nodes that have no destination keep their own skip flag.
				if (destNode != null)
					node.Attributes["SKIP"] = destNode.FlagAttribute("SKIP");
			}
		}
		
		public override void SyncDestinationSkipFlag()
		{
			// Walk down source files and copy skip to dest files:
			IFileSystemNode[] srcNodes = this.Files.Match(Match.Or(new FileContextMatch[]{Match.FileNode,Match.DataFileNode}));
			foreach (IFileSystemNode node in srcNodes)
			{
				IFileSystemNode destNode = node.Attributes["DESTINATION"] as IFileSystemNode;
				// The reverse of SyncSourceSkipFlag: the source decides the flag, and the
				// destination copy follows it.
				if (destNode != null)
					destNode.Attributes["SKIP"] = node.FlagAttribute("SKIP");
			}
		}
	}
}
