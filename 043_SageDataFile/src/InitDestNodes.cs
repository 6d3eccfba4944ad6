using System.IO;

namespace Sage.Data.File
{
  /// <summary>
  /// Performs the INITDEST operation for Backup
  /// The attribute "VIRTUAL" is set to true if the stats do not match.
  /// The actual dest file must contain a VIRTUAL attribute for this
  /// operation to work on nodes.  Failure to contain the VIRTUAL
  /// attribute means that you do not know whether the destination
  /// exists.
  /// Requirements:
  /// 1 - source base
  /// 2 - destination base
  /// 3 - destination files must be defined as all virtual nodes
  ///     but the result paths all must match the expected
  ///     destination base file/directory structure
  /// </summary>
  public class InitDestNodes : BaseNodeOp
  {
    private FileSet destFiles;
    private string srcBase;
    private string dest;

    public InitDestNodes()
    {
      Reset();
    }

    public void Reset()
    {
      destFiles = null;
      srcBase = null;
      dest = null;
    }

    public FileSet DestinationFiles
    {
      get
      {
        return destFiles;
      }
      set
      {
        destFiles = value;
      }
    }

    public string SourceBase
    {
      get
      {
        return srcBase;
      }
      set
      {
        srcBase = value;
      }
    }

    public string Destination
    {
      get
      {
        return dest;
      }
      set
      {
        dest = value;
      }
    }

    public bool Ready
    {
      get
      {
        return ((destFiles != null) &&
                (srcBase != null) &&
                (dest != null));
      }
    }

    /// <summary>
    /// Maps the source path relative to SourceBase onto Destination; "C:\src\a\b.txt" with base
    /// "C:\src" and dest "D:\bak" gives "D:\bak\a\b.txt".
    /// </summary>
    protected virtual IFileSystemNode DestNode(IFileSystemNode node)
    {
      string localpath = node.Name.RelativeNameTo(srcBase);
      FileSystemName destFsn = FileSystemName.CreateDirectoryName(this.dest);
      destFsn.BasenameExt = localpath;
      IFileSystemNode destNode = destFiles.Add(destFsn);
      // The nodes link both ways so later operations, such as MoveNodes, can find the target from
      // the source.
      node.Attributes["DESTINATION"] = destNode;
      destNode.Attributes["SOURCE"] = node;
      return destNode;
    }

    /// <summary>
    /// Without all three inputs set this does nothing and reports no progress.
    /// </summary>
    protected override void DoNodeOp(IFileSystemNode node, bool honorSkip)
    {
      if (!this.Ready)
      {
        return;
      }

      this.OnUpdateNodeOp(node, 0, false);

      IFileSystemNode dnode = this.DestNode(node);
      // Only a missing file sets VIRTUAL; an existing file keeps whatever VIRTUAL value it already
      // had.
      if (!System.IO.File.Exists(dnode.Name.FullName))
      {
        dnode.Attributes["VIRTUAL"] = true;
      } // leave this attribute alone if it already exists

      this.OnUpdateNodeOp(node, 1, false);
    }

    protected override void DoAfterDirOp(DirectoryNode dNode, bool honorSkip)
    {
      IFileSystemNode dnode = this.DestNode(dNode);
      if (!System.IO.Directory.Exists(dnode.Name.Path))
      {
        dnode.Attributes["VIRTUAL"] = true;
      }
    }
  }

  public class InitRenameDestNodes : InitDestNodes
  {
    protected override IFileSystemNode DestNode(IFileSystemNode node)
    {
      string sourceBase = this.SourceBase;
      string destBase = this.Destination;
      // Greater than zero only while inside a data file's directories, where paths are rebuilt
      // from the data directory.
      if (_processingDataFileDir > 0)
      {
        // we're inside of a datafile so we need to do some
        // pre-manipulation
        FileSystemName destFsn = FileSystemName.CreateFileName(this.Destination);
        FileSystemName destDataDir = DataFileNode.DataDirFromName(destFsn);
        sourceBase = Path.Combine(sourceBase, destDataDir.FullName);

        FileSystemName nodeDataDir = DataFileNode.DataDirFromPath(node.Name);
        destBase = node.Name.RelativeNameTo(Path.Combine(this.SourceBase, nodeDataDir.Path));
      }

      FileSystemName destFsName = FileSystemName.CreateDirectoryName(sourceBase);
      destFsName.BasenameExt = destBase;
      IFileSystemNode destNode = this.DestinationFiles.Add(destFsName);
      node.Attributes["DESTINATION"] = destNode;
      destNode.Attributes["SOURCE"] = node;
      return destNode;
    }

    public InitRenameDestNodes(string DestinationFile) {}

    #region datafile handling
    private bool _processingDataFile = false;
    private int _processingDataFileDir = 0;
    protected override void DoBeforeDataFileOp(DataFileNode dfNode)
    {
      _processingDataFile = true;
    }

    protected override void DoAfterDataFileOp(DataFileNode dfNode)
    {
      // A data file nested in another data file's directories leaves the flag set, so the
      // directories that follow it are still counted.
      _processingDataFile = (_processingDataFileDir > 0);
    }

    protected override void DoBeforeDirOp(DirectoryNode dNode, bool honorSkip)
    {
      if (_processingDataFile)
      {
        // Counts only directories entered inside a data file.
        ++_processingDataFileDir;
      }
    }

    protected override void DoAfterDirOp(DirectoryNode dNode, bool honorSkip)
    {
      base.DoAfterDirOp(dNode, honorSkip);
      // The decrement only undoes a counted directory, so the counter never goes below zero.
      if (_processingDataFileDir > 0)
      {
        --_processingDataFileDir;
      }
    }
    #endregion
  }
}
