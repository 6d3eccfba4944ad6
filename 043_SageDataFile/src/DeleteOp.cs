/*
 * Deletes the selected non-skipped files and data files through a DeleteNodes engine, then removes
 * directories left empty. DoOperation locks all nodes up front, the before-node handler unlocks
 * each one just before the engine processes it, and finally releases the rest. The handlers
 * balance the journal indent and a data-file counter and add bytes into progress. A failed node is
 * journaled with its error by the cleanup handler.
 */
using System.IO;
using System.Resources;
using System.Reflection;

namespace Sage.Data.File {
   public class DeleteOp : ScannerOperation {
      public DeleteOp() { 
         delete = new DeleteNodes();
         delete.BeforeNodeOp += new NodeOpHandler(delete_BeforeNodeOp);
         delete.UpdateNodeOp += new UpdateNodeOpHandler(delete_UpdateNodeOp);
         delete.AfterNodeOp += new NodeOpHandler(delete_AfterNodeOp);            
         delete.CleanupNodeOp += new ExceptionNodeOpHandler(delete_CleanupNodeOp);

         resourceManager = new ResourceManager("Sage.Data.File.Strings", Assembly.GetExecutingAssembly());
      }

      /// <summary>
      /// The summary always ends with the same DELETE_WARNING text that FinalWarning returns, after
      /// a blank line.
      /// </summary>
      protected override string GetSummary() {
         IFileSystemNode[] nodes = Files.Match(Match.Or(Match.FileNode,
                                                        Match.DataFileNode),
                                               Match.NoSkip);
         string files;
         string delete;

         files = resourceManager.GetString("FILE");

         if (nodes.Length != 1) {
            files = resourceManager.GetString("FILES");
         }

         delete = string.Format(resourceManager.GetString("DELETE_READY"), 
                                nodes.Length,
                                files);

         return string.Format("{0}\n\n{1}", delete, resourceManager.GetString("DELETE_WARNING"));
      }

      public override string FinalWarning {
         get {return resourceManager.GetString("DELETE_WARNING");}
      }

      protected override void DoOperation() {
         IFileSystemNode[] nodes = Files.Match(Match.Or(Match.FileNode,
                                                        Match.DataFileNode),
                                               Match.NoSkip);
         try {
            NodeUtils.LockAll(nodes);

            curSize    = 0;
            // totSize is the whole set's size, the denominator of byte progress; curSize is
            // rebuilt from zero each run.
            totSize    = Files.Size;
            doDataFile = 0;
            
            delete.CancelableThread = CancelableThread;

            Journal.Message("Deleting:", JournalLevel.Detail);
            Journal.IncrementLevel(JournalLevel.Detail);

            delete.Execute(nodes);

            Journal.DecrementLevel(JournalLevel.Detail);

            //
            // Perform clean-up by deleting the empty directories
            //
            IFileSystemNode[] directories = Files.Match(Match.DirectoryNode, Match.NonVirtual);
            // Walks the non-virtual directories from the last entry to the first. Each is deleted
            // only if it has no entries at that moment, so a directory still holding anything is
            // kept.
            for (int idx = directories.Length; idx > 0; --idx) {
               if (Directory.GetFileSystemEntries(directories[idx-1].Name.FullName).Length == 0) {
                  DirectoryInfo info = new DirectoryInfo(directories[idx-1].Name.FullName);
                  // A read-only directory has its attributes reset to plain Directory, which drops
                  // the read-only flag, before deletion.
                  if ((info.Attributes & FileAttributes.ReadOnly) == FileAttributes.ReadOnly) {
                     info.Attributes = FileAttributes.Directory;
                  }

                  Directory.Delete(directories[idx-1].Name.FullName, true);
               }
            }
         }
         finally {
            NodeUtils.UnlockAll(nodes);
         }
      }


      /// <summary>
      /// Paired with either AfterNodeOp or CleanupNodeOp, which undo its indent increase and
      /// data-file count.
      /// </summary>
      private void delete_BeforeNodeOp(object sender, NodeOpEventArgs args) {
         Journal.Message(args.Node.Name.FullName, JournalLevel.Detail);
         Journal.IncrementLevel(JournalLevel.Detail);

         if (args.Node is DataFileNode) {
            doDataFile++;
         }

         NodeUtils.Unlock(args.Node);
      }

      /// <summary>
      /// Journal lines appear only inside a data file and when UpdateJournal is set. Progress is
      /// cumulative bytes over totSize.
      /// </summary>
      private void delete_UpdateNodeOp(object sender, UpdateNodeOpEventArgs args) {
         if (args.UpdateJournal && (doDataFile > 0)) {
            string s = args.Node.Name.FullName;

            Journal.Message(s, JournalLevel.Verbose);
         }

         string op = string.Format("Deleting {0}\nfrom folder {1}", 
                                    args.Node.Name.BasenameExt,
                                    args.Node.Name.Path);

         curSize += args.Bytes;

         OnProgressBytes(op, curSize, totSize);
      }

      private void delete_AfterNodeOp(object sender, NodeOpEventArgs args) {
         Journal.DecrementLevel(JournalLevel.Detail);

         if (args.Node is DataFileNode) {
            doDataFile--;
         }
      }

      /// <summary>
      /// Balances the before handler for a node that failed, then journals the failure and reports
      /// the error.
      /// </summary>
      private void delete_CleanupNodeOp(object sender, ExceptionNodeOpEventArgs args) {
         Journal.DecrementLevel(JournalLevel.Detail);

         Journal.Message(string.Format("Did not delete {0}.", args.Node.Name.FullName),
                         JournalLevel.Detail);

         Journal.Error(args.NodeException.Message);

         if (args.Node is DataFileNode) {
            doDataFile--;
         }
      }

      private DeleteNodes     delete;             

      private ulong           curSize;
      private ulong           totSize;

      private int             doDataFile;

      private ResourceManager resourceManager;
   }
}
