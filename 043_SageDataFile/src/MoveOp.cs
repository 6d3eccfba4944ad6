/*
 * Moves the selected file and data file nodes to the destination through a MoveNodes helper, then
 * deletes source directories left empty. The constructor wires four MoveNodes events to handlers
 * that journal each node, add up bytes for progress and track nesting inside data files.
 * DoOperation resets the shared counters before Execute, so those handlers depend on it running
 * first. Nodes are locked before the move, each is unlocked as its own move starts, and a finally
 * block unlocks them all again.
 */
using System.Resources;
using System.Text;
using System.Windows.Forms;
using Microsoft.Win32.SafeHandles;

namespace Sage.Data.File
{
    /// <summary>
    /// MoveOp performs a move operation of the selected source files
    /// to the destination.
    /// </summary>
    public class MoveOp : WithDestOperation
    {
        private ResourceManager resourceManager;
        private MoveNodes move;
        private ulong curSize;              // bytes done
        private ulong totSize;              // total bytes
        /// <summary>
        /// Number of data file nodes whose move has started but not yet ended; while above zero,
        /// update events are also written to the verbose journal.
        /// </summary>
        private int doDataFile;             // doing data file counter

        /// <summary>
        /// Create an empty move operation.
        /// </summary>
        public MoveOp()
        {
            // The handlers below keep balanced state: every BeforeNodeOp increment of the journal
            // level and data file count is undone by either AfterNodeOp or CleanupNodeOp.
            move = new MoveNodes();
            move.BeforeNodeOp += new NodeOpHandler(move_BeforeNodeOp);
            move.UpdateNodeOp += new UpdateNodeOpHandler(move_UpdateNodeOp);
            move.AfterNodeOp += new NodeOpHandler(move_AfterNodeOp);
            move.CleanupNodeOp += new ExceptionNodeOpHandler(move_CleanupNodeOp);
            resourceManager = new ResourceManager("Sage.Data.File.Strings", System.Reflection.Assembly.GetExecutingAssembly());
        }

        /// <summary>
        /// Returns a status summary of this operation.
        /// </summary>
        /// <returns>Status summary</returns>
        protected override string GetSummary()
        {
            IFileSystemNode[] matchFiles =
                Files.Match(
                    Match.Or(Match.FileNode, Match.DataFileNode),
                    Match.NoSkip);
            string fileString = resourceManager.GetString("FILE");
            // Any count other than one, including zero, takes the plural word.
            if (matchFiles.Length != 1)
            {
                fileString = resourceManager.GetString("FILES");
            }

            return string.Format(resourceManager.GetString("MOVE_READY"),
                matchFiles.Length, fileString, Destination);
        }

        /// <summary>
        /// Performs the operation.
        /// </summary>
        protected override void DoOperation()
        {
            IFileSystemNode[] matchFiles =
                Files.Match(
                    Match.Or(Match.FileNode, Match.DataFileNode),
                    Match.NoSkip);
            try
            {
                NodeUtils.LockAll(matchFiles);
                curSize = 0;
                // The byte total that progress compares curSize against; curSize starts at zero
                // for each run.
                totSize = Files.Size;
                doDataFile = 0;
                move.CancelableThread = CancelableThread;
                Journal.Message("Moving:", JournalLevel.Detail);
                Journal.IncrementLevel(JournalLevel.Detail);
                move.Execute(matchFiles);
                Journal.DecrementLevel(JournalLevel.Detail);

                // Delete the now empty directories
                IFileSystemNode[] dirFiles = Files.Match(Match.DirectoryNode, Match.NonVirtual);
                // Walks the directory list from its last entry back to its first; a directory is
                // removed only if it holds no entries when it is reached.
                for (int i = dirFiles.Length; i > 0; i--)
                {
                    string[] entries = System.IO.Directory.GetFileSystemEntries(dirFiles[i - 1].Name.FullName);

                    if (entries.Length == 0)
                    {
                        System.IO.DirectoryInfo di = new System.IO.DirectoryInfo(dirFiles[i - 1].Name.FullName);
                        // Resets the attributes to plain Directory so a read-only flag does not
                        // block the delete.
                        if ((di.Attributes & System.IO.FileAttributes.ReadOnly) == System.IO.FileAttributes.ReadOnly)
                        {
                            di.Attributes = System.IO.FileAttributes.Directory;
                        }

                        System.IO.Directory.Delete(dirFiles[i - 1].Name.FullName, true);    // recursive = true
                    }
                }

            }
            finally
            {
                // Runs even when the move or a directory delete throws, so no node is left locked.
                NodeUtils.UnlockAll(matchFiles);
            }
        }

        private void move_BeforeNodeOp(object sender, NodeOpEventArgs args)
        {
            Journal.Message(args.Node.Name.FullName, JournalLevel.Detail);
            // Nests this node's messages one level deeper; AfterNodeOp or CleanupNodeOp lowers the
            // level again.
            Journal.IncrementLevel(JournalLevel.Detail);

            // Keep track of datafiles that you're processing.
            if (args.Node is DataFileNode)
            {
                doDataFile++;
            }

            // Every node was locked in DoOperation; this one is released just before it is moved.
            NodeUtils.Unlock(args.Node);
        }

        private void move_UpdateNodeOp(
            [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA1801:ReviewUnusedParameters", MessageId = "0")]
            object sender, UpdateNodeOpEventArgs args)
        {
            if (args.UpdateJournal && doDataFile > 0)
            {
                string msg = args.Node.Name.FullName;
                Journal.Message(msg, JournalLevel.Verbose);
            }

            string message = string.Format("Moving {0}\nfrom folder {1}",
                args.Node.Name.BasenameExt, args.Node.Name.Path);
            // Bytes accumulate across all nodes, so two updates of 4096 bytes each bring curSize
            // to 8192.
            curSize += args.Bytes;
            OnProgressBytes(message, curSize, totSize);
        }

        private void move_AfterNodeOp(object sender, NodeOpEventArgs args)
        {
            Journal.DecrementLevel(JournalLevel.Detail);

            // Keep track of datafiles that you're processing.
            if (args.Node is DataFileNode)
            {
                doDataFile--;
            }
        }

        private void move_CleanupNodeOp(object sender, ExceptionNodeOpEventArgs args)
        {
            // On failure this undoes the level raised in BeforeNodeOp before logging the error.
            Journal.DecrementLevel(JournalLevel.Detail);
            Journal.Message(string.Format("Did not move {0}.",
                args.Node.Name.FullName), JournalLevel.Detail);
            Journal.Error(args.NodeException.Message);

            // Keep track of datafiles that you're processing.
            if (args.Node is DataFileNode)
            {
                doDataFile--;
            }
        }
    }
}
