/*
 * Moves each file to the node held in its DESTINATION attribute, creating destination directories
 * first and replacing any existing target file, even a read-only one. After a directory, or a data
 * file's data directory, has been processed, it is deleted if it is empty, so moved trees leave no
 * empty source directories.
 */
using System.IO;

namespace Sage.Data.File
{
  public class MoveNodes : BaseNodeOp
  {
    protected override void DoNodeOp(IFileSystemNode node, bool honorSkip)
    {
      IFileSystemNode dest = node.Attributes["DESTINATION"] as IFileSystemNode;
      if (dest != null)
      {
        this.OnUpdateNodeOp(node, 0, true);

        // create any directories as needed.
        Directory.CreateDirectory(dest.Name.Path);

        // copy the file depending on whether it exists or not.
        if (System.IO.File.Exists(dest.Name.FullName))
        {
          // File.Delete refuses read-only files, so the read-only flag is cleared first.
          if ((System.IO.File.GetAttributes(dest.Name.FullName) & FileAttributes.ReadOnly) == FileAttributes.ReadOnly)
          {
            System.IO.File.SetAttributes(dest.Name.FullName, FileAttributes.Normal);
          }
          System.IO.File.Delete(dest.Name.FullName);
        }
        System.IO.File.Move(node.Name.FullName, dest.Name.FullName);
        this.OnUpdateNodeOp(node, this.GetFileSize(node), false);
      }
    }

    protected override void DoBeforeDirOp(DirectoryNode dNode, bool honorSkip)
    {
      // Every directory that reaches here must carry a DESTINATION node, or the next line throws.
      IFileSystemNode dest = dNode.Attributes["DESTINATION"] as IFileSystemNode;
      // create any directories as needed.
      Directory.CreateDirectory(dest.Name.Path);
    }

    protected override void DoAfterDirOp(DirectoryNode dNode, bool honorSkip)
    {
      string[] dirGet = Directory.GetFileSystemEntries(dNode.Name.Path);
      // Only an empty directory is removed, and the non-recursive delete would not remove contents
      // anyway.
      if (dirGet.GetLength(0) == 0)
      {
        DirectoryInfo di = new DirectoryInfo(dNode.Name.Path);
        if ((di.Attributes & FileAttributes.ReadOnly) == FileAttributes.ReadOnly)
        {
          di.Attributes = FileAttributes.Directory;
        }
        Directory.Delete(dNode.Name.Path, false);
      }
    }

    protected override void DoAfterDataFileOp(DataFileNode dfNode)
    {
      if (Directory.GetFileSystemEntries(dfNode.PVDataDir).Length == 0)
      {
        DirectoryInfo di = new DirectoryInfo(dfNode.PVDataDir);
        if ((di.Attributes & FileAttributes.ReadOnly) == FileAttributes.ReadOnly)
        {
          di.Attributes = FileAttributes.Directory;
        }
        Directory.Delete(dfNode.PVDataDir);
      }
    }
  }
}
