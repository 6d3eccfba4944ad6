/*
 * Copies the selected non-skipped files and data files to Destination through a CopyNodes engine,
 * reacting to its per-node events. DoOperation locks all nodes first. The before-node handler
 * unlocks each node just before it is copied, and finally releases whatever locks remain. The
 * handlers keep the journal indent balanced, track how many data files are open and add reported
 * bytes into progress. When a node fails, a CleanupNodes engine is run on its recorded destination
 * node, and failures in that cleanup are only logged.
 */
using System.IO;
using System.Resources;
using System.Reflection;

namespace Sage.Data.File {
   public class CopyOp : WithDestOperation {
      /// <summary>
      /// Handlers are attached once here, and both engines are reused for every run.
      /// </summary>
      public CopyOp() { copy = new CopyNodes();
                        copy.BeforeNodeOp += new NodeOpHandler(copy_BeforeNodeOp);
                        copy.UpdateNodeOp += new UpdateNodeOpHandler(copy_UpdateNodeOp);
                        copy.AfterNodeOp += new NodeOpHandler(copy_AfterNodeOp);
                        copy.CleanupNodeOp += new ExceptionNodeOpHandler(copy_CleanupNodeOp);

                        cleanup = new CleanupNodes();
                        cleanup.CleanupNodeOp += new ExceptionNodeOpHandler(cleanup_CleanupNodeOp);
                        cleanup.CleanupSubNodeOp += new ExceptionNodeOpHandler(cleanup_CleanupSubNodeOp);

                        resourceManager = new ResourceManager("Sage.Data.File.Strings", Assembly.GetExecutingAssembly());}

      protected override string GetSummary() {
         IFileSystemNode[] nodes = Files.Match(Match.Or(Match.FileNode,
                                                        Match.DataFileNode),
                                               Match.NoSkip);
         string files;

         files = resourceManager.GetString("FILE");

         if (nodes.Length != 1) {
            files = resourceManager.GetString("FILES");
         }

         return string.Format(resourceManager.GetString("COPY_READY"),
                              nodes.Length,
                              files,
                              Destination);
      }

      /// <summary>
      /// Counters are reset on each run; totSize, the whole set's size, is the denominator of byte
      /// progress. The engine is given this operation's cancelable thread.
      /// </summary>
      protected override void DoOperation() {
         IFileSystemNode[] nodes = Files.Match(Match.Or(Match.FileNode,
                                                        Match.DataFileNode),
                                               Match.NoSkip);
         try {
            NodeUtils.LockAll(nodes);

            curSize    = 0;
            totSize    = Files.Size;
            doDataFile = 0;
            
            copy.CancelableThread = this.CancelableThread;

            Journal.Message("Copying:", JournalLevel.Detail);
            Journal.IncrementLevel(JournalLevel.Detail);

            copy.Execute(nodes);

            Journal.DecrementLevel(JournalLevel.Detail);
         }
         finally {
            NodeUtils.UnlockAll(nodes);
         }
      }


      /// <summary>
      /// Paired with either AfterNodeOp or CleanupNodeOp, which undo its indent increase and
      /// data-file count.
      /// </summary>
      private void copy_BeforeNodeOp(object sender, NodeOpEventArgs args) {
         Journal.Message(args.Node.Name.FullName, JournalLevel.Detail);
         Journal.IncrementLevel(JournalLevel.Detail);

         if (args.Node is DataFileNode) {
            doDataFile++;
         }

         NodeUtils.Unlock(args.Node);
      }

      /// <summary>
      /// Per-item journal lines appear only while doDataFile is above zero and the engine sets
      /// UpdateJournal. Bytes accumulate across all nodes: with totSize 1000 and updates of 200,
      /// 300 and 500, progress reads 200, 500 and 1000 of 1000.
      /// </summary>
      private void copy_UpdateNodeOp(object sender, UpdateNodeOpEventArgs args) {
         if (args.UpdateJournal && (doDataFile > 0)) {
            string s = args.Node.Name.FullName;

            Journal.Message(s, JournalLevel.Verbose);
         }

         string op = string.Format("Copying {0}\nfrom folder {1}", 
                                   args.Node.Name.BasenameExt, 
                                   args.Node.Name.Path);


         curSize += args.Bytes;

         OnProgressBytes(op, curSize, totSize);
      }

      private void copy_AfterNodeOp(object sender, NodeOpEventArgs args) {
         Journal.DecrementLevel(JournalLevel.Detail);

         if (args.Node is DataFileNode) {
            doDataFile--;
         }
      }

      /// <summary>
      /// Undoes the before handler's indent and count for a failed node and logs the error. It then
      /// runs cleanup on the node stored under the DESTINATION attribute, if that attribute holds
      /// one.
      /// </summary>
      private void copy_CleanupNodeOp(object sender, ExceptionNodeOpEventArgs args) {
         Journal.DecrementLevel(JournalLevel.Detail);

         Journal.Message(string.Format("Did not copy {0}.", args.Node.Name.FullName),
                         JournalLevel.Detail);

         Journal.Error(args.NodeException.Message);

         if (args.Node is DataFileNode) {
            doDataFile--;
         }

         IFileSystemNode node = args.Node.Attributes["DESTINATION"] as IFileSystemNode;

         if (node != null) {
            cleanup.Execute(new IFileSystemNode[] {node});
         }
      }

      /// <summary>
      /// Cleanup failures are journaled and reported, not rethrown.
      /// </summary>
      private void cleanup_CleanupNodeOp(object sender, ExceptionNodeOpEventArgs args) {
         Journal.Message(string.Format("Did not successfully complete cleaning up node {0}.",
                                       args.Node.Name.FullName),
                         JournalLevel.Verbose);

         Journal.Error(args.NodeException.Message);
      }

      private void cleanup_CleanupSubNodeOp(object sender, ExceptionNodeOpEventArgs args) {
         Journal.Message(string.Format("Did not successfully complete cleaning up sub-node {0}.",
                                       args.Node.Name.FullName),
                         JournalLevel.Verbose);

         Journal.Error(args.NodeException.Message);
      }


      private CopyNodes       copy;
      private CleanupNodes    cleanup;

      private ulong           curSize;
      private ulong           totSize;

      /// <summary>
      /// Number of data-file nodes between their before and after events; a value above zero
      /// enables per-item journal lines.
      /// </summary>
      private int             doDataFile;

      private ResourceManager resourceManager;
   }
}
