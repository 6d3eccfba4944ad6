/*
 * Locks and unlocks the files behind nodes and skips directories; each node keeps its FileLock in
 * the FILE_LOCK attribute, so the same lock object is reused and later released.
 */
using System;

namespace Sage.Data.File
{
  public class NodeUtils
  {
    public static void Lock(IFileSystemNode node)
    {
      if (node is DirectoryNode)
      {
        return;
      }

      FileLock fileLock = node.Attributes["FILE_LOCK"] as FileLock;
      if (fileLock == null)
      {
        fileLock = new FileLock(node.Name.FullName);
        node.Attributes["FILE_LOCK"] = fileLock;
      }

      // A failed lock throws, and LockAll then stops, leaving earlier nodes locked.
      if (!fileLock.Lock())
      {
        throw new ApplicationException(String.Format("Unable to lock {0}.", node.Name.FullName));
      }
    }

    public static void LockAll(IFileSystemNode[] nodes)
    {
      foreach (IFileSystemNode node in nodes)
      {
        Lock(node);
      }
    }

    public static void Unlock(IFileSystemNode node)
    {
      if (node is DirectoryNode)
      {
        return;
      }

      // Nodes that were never locked have no FileLock and are skipped.
      FileLock fileLock = node.Attributes["FILE_LOCK"] as FileLock;
      if (fileLock != null)
      {
        fileLock.Unlock();
      }
    }

    public static void UnlockAll(IFileSystemNode[] nodes)
    {
      foreach (IFileSystemNode node in nodes)
      {
        Unlock(node);
      }
    }
  }
}
