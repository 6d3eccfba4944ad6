/*
 * Builds a compressed archive from the selected file set using the CP5 zip library. DoScan adds
 * control files to the scanned set, and the free-space methods estimate the archive's size from
 * node sizes. DoOperation then does the work. A TransformVisitor walks the volume of the first
 * reflection node and locks every non-skipped data file and plain file. The two groups are then
 * added to the archive in separate passes, each with its own progress handler, and each group is
 * unlocked only while it is being archived. Finally and catch blocks release and clear the locks
 * and restore the working directory.
 */
using System;
using System.IO;
using System.Text;
using System.Collections;
using System.Resources;
using System.Reflection;
using LandaTec.CompressionPlus;

namespace Sage.Data.File {
   public class ArchiveOp : ScannerOperation {
      /// <summary>
      /// Both progress handlers are built once and kept in fields, so DoOperation can attach and
      /// detach the same delegate instances on the zip object's Progress event.
      /// </summary>
      public ArchiveOp() {_phandler1 = new ProgressHandler(Archive1_Progress);
                          _phandler2 = new ProgressHandler(Archive2_Progress); 
                          resourceManager = new ResourceManager("Sage.Data.File.Strings", Assembly.GetExecutingAssembly());}

      /// <summary>
      /// Target path of the archive; a null assignment is stored as an empty string. Its directory
      /// is also where free space is measured.
      /// </summary>
      public string ArchiveName {
         get {return _archive;}
         set {_archive = ((value == null) ? string.Empty : value);}
      }

      /// <summary>
      /// Optional archive comment; null becomes empty, and an empty value means DoOperation writes
      /// no comment.
      /// </summary>
      public string Comment {
         get {return _comment;}
         set {_comment = ((value == null) ? string.Empty : value);}
      }

      /// <summary>
      /// Runs the base scan first, then lets AddControlFiles add its nodes to Files, and journals
      /// the nodes it reports as added.
      /// </summary>
      protected override void DoScan() {
         base.DoScan();

         Journal.Message("Adding control files.", JournalLevel.Verbose);

         IFileSystemNode[] added = AddControlFiles.Execute(Files);

         JournalizeNodes(added);
      }

      /// <summary>
      /// Source is the sum of NODE_SIZE over non-skipped file and data-file nodes, counting half of
      /// each plain file and a tenth of every other node. For example, a 1000-byte file node and a
      /// 1000-byte data file give 500 + 100 = 600. Overwrite is zero because the archive is newly
      /// created, and free is read for the archive's directory.
      /// </summary>
      public override void GetFreeSpaceValues(
         out UInt64 source, 
         out UInt64 overwrite, 
         out UInt64 free) {

         IFileSystemNode[] nodes;

         // Get value for source -- including node overhead (due to archive)

         source = 0;
         nodes  = Files.Match(Match.Or(Match.FileNode, 
                                       Match.DataFileNode), 
                              Match.NoSkip);

         foreach (IFileSystemNode node in nodes) {
            // NODE_SIZE is unboxed straight to UInt64, so every matched node must hold it as
            // exactly that type or the cast throws.
            UInt64 size = (UInt64)node.Attributes["NODE_SIZE"];

            if (node is FileNode) {
               source += (size / 2);
            }
            else {
               source += (size / 10);
            }
         }

         // Get overwrite -- none due to creation

         overwrite = 0;

         // Get free space

         ValidateUtils.FreeSpace(Path.GetDirectoryName(_archive), out free);
      }

      /// <summary>
      /// File sizes are decorated only on the first validation, while node sizes are recomputed on
      /// every pass, including revalidation, before the base check runs.
      /// </summary>
      protected override bool DoValidateFreeSpace(bool revalidate) {
         if (!revalidate) {
            DecorateFileInfo.FileSize(Files, false);
         }

         DecorateFileInfo.NodeSize(Files, false); 

         return base.DoValidateFreeSpace(revalidate);
      }

      /// <summary>
      /// The singular FILE string is used only when the count is exactly one, so zero and two both
      /// read as plural. ARCHIVE_READY is filled with the count, the word and the archive path.
      /// </summary>
      protected override string GetSummary() {
         IFileSystemNode[] nodes = Files.Match(Match.Or(Match.FileNode,
                                                        Match.DataFileNode),
                                               Match.NoSkip);
         String files;

         files = resourceManager.GetString("FILE");

         if (nodes.Length != 1) {
            files = resourceManager.GetString("FILES");
         }

         return string.Format(resourceManager.GetString("ARCHIVE_READY"), 
                              nodes.Length,
                              files, 
                              _archive);
      }

      /// <summary>
      /// Maps progress of the first pass, the data files, onto the 0 to 10 band of the overall bar.
      /// </summary>
      private void Archive1_Progress(object sender, ProgressEventArgs args) {
         ScaledProgress(args, 
                        "Archiving gateway files:  ",
                        0, 
                        10);
      }

      /// <summary>
      /// Maps the second pass, the plain files, onto the 10 to 95 band. When the pass reports its
      /// maximum value, the description switches to the COPYING_ARCHIVE string.
      /// </summary>
      private void Archive2_Progress(object sender, ProgressEventArgs args) {
         if (args.Value == args.MaxValue) {
            string s = resourceManager.GetString("COPYING_ARCHIVE");
            
            ScaledProgress(s, 
                           args.MinValue, 
                           args.MaxValue, 
                           10, 
                           95,
                           args.Value);
         }
         else {
            ScaledProgress(args, 
                           "Archiving files: ",
                           10, 
                           95);
         }
      }

      protected override void DoOperation() {
         // Only the first reflection node is used: its path becomes the base for relative names,
         // and its volume is the one walked.
         IFileSystemNode[] nodes = ReflectionNodes.Find(Files);
         
         if (nodes.Length < 1) {
            return;
         }

         string path = nodes[0].Name.Path;

         TransformVisitor tv = new TransformVisitor();

         // The walk itself takes locks, so it sits inside the try whose catch releases them if
         // locking fails partway.
         try {
         Files.Walk(nodes[0].Name.Volume, tv);

         // Nothing to archive. No locks are held here, because the visitor records a node only
         // after its lock succeeds.
         if ((tv.FileNodes.Count == 0) && (tv.DataNodes.Count == 0)) {
            return;
         }

         using (CP5 cp5 = new CP5()) {
            using (CP5.Zip z = new CP5.Zip(cp5, _archive, CP5.OpenMode.OpenCreate)) {
               string directory = Environment.CurrentDirectory;

               try {
                  Journal.Message("Backing up:", JournalLevel.Detail);
                  Journal.IncrementLevel(JournalLevel.Detail);

                  // The current directory is set to the base path so the relative names built by
                  // Spec resolve against it; finally puts the original back.
                  Environment.CurrentDirectory = path;

                  // Data files are unlocked only for their own Add and relocked right after, so
                  // they stay held while the plain files are archived.
                  UnlockAll(tv.DataLocks);

                  z.Progress += _phandler1;
                  z.Add(Spec(path, tv.DataNodes), null, ArchiveSwitches);
                  z.Progress -= _phandler1;

                  LockAll(tv.DataLocks);

                  UnlockAll(tv.FileLocks);

                  z.Progress += _phandler2;
                  z.Add(Spec(path, tv.FileNodes), null, ArchiveSwitches);                   
                  z.Progress -= _phandler2;

                  JournalizeArchivedFiles();

                  if (_comment != string.Empty) {
                     z.Comment = _comment;

                     Journal.Message("Adding comment", JournalLevel.Detail);
                  }

                  Journal.DecrementLevel(JournalLevel.Detail);
               }
               finally {
                  // Restores the directory and releases every lock whether or not the block
                  // failed; plain-file unlocks report progress in the 95 to 100 band. Clearing the
                  // lists turns the catch block's repeat unlocks into no-ops when the failure came
                  // from this inner block.
                  Environment.CurrentDirectory = directory;

                  UnlockAll(tv.DataLocks);
                  UnlockAll(tv.FileLocks, 95, 100);

                  tv.DataLocks.Clear();
                  tv.FileLocks.Clear();
               }
            }
         }
         }
         catch {
            // Covers failures before the inner finally ran, such as a lock failure during the walk
            // or an error opening the archive, releasing whatever locks were collected before
            // rethrowing.
            UnlockAll(tv.DataLocks);
            UnlockAll(tv.FileLocks);
            throw;
         }
      }

      private void JournalizeArchivedFiles() {
         // Journals all non-skipped data files, then all plain files, taken from Files rather than
         // from the visitor's lists.
         IFileSystemNode[] ds = Files.Match(Match.DataFileNode, Match.NoSkip);

         WriteDataFilesToJournal(ds, JournalLevel.Detail);

         IFileSystemNode[] fs = Files.Match(Match.FileNode, Match.NoSkip);

         WriteFilesToJournal(fs, JournalLevel.Detail);
      }

      /// <summary>
      /// Builds the space-separated list of quoted names passed to Add, each relative to path, and
      /// skips names that come back empty. If two nodes give a.dat and sub\b.txt, the result is
      /// "a.dat" "sub\b.txt" with a trailing space; an empty list gives an empty string.
      /// </summary>
      private static string Spec(string path, ArrayList nodes) {
         StringBuilder sb = new StringBuilder();

         foreach (IFileSystemNode node in nodes) {
            string s = node.Name.RelativeNameTo(path);

            if (s != string.Empty) {
               sb.AppendFormat("\"{0}\" ", s);
            }
         }

         return sb.ToString();
      }

      /// <summary>
      /// Relocks in list order and throws on the first failure, leaving the remaining entries
      /// unlocked; the caller's finally then unlocks the whole list.
      /// </summary>
      private static void LockAll(ArrayList list) {
         foreach (FileLock fileLock in list) {
            if (!fileLock.Lock()) {
               throw new ApplicationException("Unable to relock files.");
            }
         }
      }

      /// <summary>
      /// Unlocks each lock and reports count out of list.Count scaled into low..high. With four
      /// locks and a band of 95 to 100, the second unlock reports 2 of 4. An empty list reports
      /// nothing.
      /// </summary>
      private void UnlockAll(ArrayList list, int low, int high) {
         int count = 0;

         foreach (FileLock fileLock in list) {
            fileLock.Unlock();

            count++;

            ScaledProgress(resourceManager.GetString("UNLOCKING_FILES"),
                           0,
                           list.Count, 
                           low,
                           high,
                           count);
         }
      }

      private static void UnlockAll(ArrayList list) {
         foreach (FileLock fileLock in list) {
            fileLock.Unlock();
         }
      }

      /// <summary>
      /// Collects the nodes to archive during the walk, splitting data files from plain files and
      /// locking each one as it is found. Each node list has a parallel lock list filled in the
      /// same order, and a lock failure throws before its node is recorded.
      /// </summary>
      class TransformVisitor : IFileTreeVisitor        {
         public bool VisitVolume_Begin(FileContext context) {
            // Volumes with an empty ID or the SKIP flag return false; directories and data files
            // return false only for SKIP.
            if ((context.Volume.ID == string.Empty) ||
                (context.Node.FlagAttribute("SKIP"))) {

               return false;
            }
      
            return true;
         }

         public void VisitVolume_End(FileContext context) {
         }

         public bool VisitDirectory_Begin(FileContext context) {
            if (context.Node.FlagAttribute("SKIP")) {
               return false;
            }
      
            return true;
         }

         public void VisitDirectory_End(FileContext context) {
         }

         public bool VisitDataFile_Begin(FileContext context) {
            if (context.Node.FlagAttribute("SKIP")) {
               return false;
            }

            AddData(context.Node);

            return true;
         }

         public void VisitDataFile_End(FileContext context) {
         }

         /// <summary>
         /// Plain files flagged SKIP are left out without a lock.
         /// </summary>
         public void VisitFile(FileContext context) {
            if (!context.Node.FlagAttribute("SKIP")) {
               AddFile(context.Node);
            }
         }

         private void AddData(IFileSystemNode node) {
            FileLock fileLock = new FileLock(node.Name.FullName);

            if (fileLock.Lock()) {
               DataLocks.Add(fileLock);
            }
            else {
               throw new ApplicationException("Unable to lock file.");
            }

            DataNodes.Add(node);
         }

         private void AddFile(IFileSystemNode node) {
            FileLock fileLock = new FileLock(node.Name.FullName);

            if (fileLock.Lock()) {
               FileLocks.Add(fileLock);
            }
            else {
               throw new ApplicationException(string.Format("Unable to lock {0}.", node.Name.FullName));
            }

            FileNodes.Add(node);
         }

         public ArrayList DataNodes  = new ArrayList();
         public ArrayList DataLocks  = new ArrayList();

         public ArrayList FileNodes  = new ArrayList();
         public ArrayList FileLocks  = new ArrayList();
      }
     
      private string  _archive = string.Empty;
      private string  _comment = string.Empty;

      private ProgressHandler _phandler1;
      private ProgressHandler _phandler2;

      private ResourceManager resourceManager;

      private const string    ArchiveSwitches = "-a -a+ -n -whs -.LR";
   }
}
