/*
 * Renames one file or data file by moving it with MoveNodes, taking the destination from the
 * WithDestOperation base. The Source setter leaves at most one path in the file set, and
 * DoOperation hands the unskipped nodes to the mover. The mover's before, update, after and
 * cleanup events keep the journal indentation balanced and track whether a data file is being
 * moved. They also turn moved bytes into progress.
 */
using System.Reflection;
using System.Resources;

namespace Sage.Data.File
{
    public class RenameOp : WithDestOperation
    {
        // Construction/Destruction
        //
        public RenameOp()
            : base()
        {
            // Initialize other members.
            //
            move = new MoveNodes();

            // Hook up operation handler.
            //
            move.BeforeNodeOp += new NodeOpHandler(rename_BeforeNodeOp);
            move.UpdateNodeOp += new UpdateNodeOpHandler(rename_UpdateNodeOp);
            move.AfterNodeOp += new NodeOpHandler(rename_AfterNodeOp);
            move.CleanupNodeOp += new ExceptionNodeOpHandler(rename_CleanupNodeOp);

            resourceManager = new ResourceManager("Sage.Data.File.Strings", Assembly.GetExecutingAssembly());
        }


        // Source
        //
        public string Source
        {
            // Reads back the first file or data-file node, or an empty string when there is none.
            get
            {
                IFileSystemNode node = GetSourceNode();
                if (node == null)
                {
                    return string.Empty;
                }

                return node.Name.FullName;
            }

            set
            {
                // Setting replaces the whole file set; a null or empty value leaves it empty.
                Files.Clear();
                if ((value != null) && (value != string.Empty))
                {
                    Files.Add(value);
                }
            }
        }
        IFileSystemNode GetSourceNode()
        {
            // When several nodes match, only the first counts as the source.
            IFileSystemNode[] nodes = Files.Match(new FileContextMatch[] { Match.Or(new FileContextMatch[]{Match.FileNode, Match.DataFileNode}) });
            if (nodes.Length == 0)
            {
                return null;
            }
            return nodes[0];
        }


        // Free Space Requirements
        //
        public override void GetFreeSpaceValues(out ulong source, out ulong overwrite, out ulong free)
        {
            // Source and overwrite are both the total size, so the required space works out to
            // zero and the free-space check never raises a condition.
            source = Files.Size;
            overwrite = Files.Size;

            string drive = GetSourceNode().Name.Path;
            ValidateUtils.FreeSpace(drive, out free);
        }

        protected override InitDestNodes CreateInitDestNodes()
        {
            // Destination nodes are built from the current Source path.
            return new InitRenameDestNodes(Source);
        }




        // GetSummary
        //
        protected override string GetSummary()
        {
            string summary = string.Empty;
            IFileSystemNode[] files = Files.Match(new FileContextMatch[] { Match.Or(new FileContextMatch[]{Match.FileNode, 
                                                                                                                                              Match.DataFileNode}),
                                                                            Match.NoSkip });
            // When no unskipped file is left, a fixed message replaces the source-to-destination
            // summary.
            if (files.Length != 0)
            {
                summary = string.Format(resourceManager.GetString("RENAME_READY"), Source, Destination);
            }
            else
            {
                summary = string.Format(resourceManager.GetString("NO_FILES_TO_RENAME"));
            }

            return summary;
        }

        // DoOperation
        //
        protected override void DoOperation()
        {
            IFileSystemNode[] nodes = Files.Match(new FileContextMatch[] { Match.Or(new FileContextMatch[]{Match.FileNode, 
                                                                                                                                            Match.DataFileNode}),
                                                                                            Match.NoSkip });
            // The counters are reset on each run, and byte progress is measured against the set's
            // total Size.
            curSize = 0;
            totSize = Files.Size;
            doDataFile = 0;

            // The mover polls the same cancel source as this operation.
            move.CancelableThread = CancelableThread;
            Journal.Message("Renaming:", JournalLevel.Detail);
            Journal.IncrementLevel(JournalLevel.Detail);
            move.Execute(nodes);
            Journal.DecrementLevel(JournalLevel.Detail);
        }


        // Reset
        //
        public override void Reset()
        {
            // Unlike the base Reset, this keeps the file set, so Source survives a reset and only
            // validation is invalidated.
            Invalidate();
        }

        /// <summary>
        /// Each node gets its own indent until its after or cleanup event. doDataFile counts the
        /// data files in progress, so updates know when to list contained files.
        /// </summary>
        private void rename_BeforeNodeOp(object sender, NodeOpEventArgs args)
        {
            Journal.Message(args.Node.Name.FullName, JournalLevel.Detail);
            Journal.IncrementLevel(JournalLevel.Detail);
            if (args.Node is DataFileNode)
                doDataFile++;
        }

        private void rename_UpdateNodeOp(object sender, UpdateNodeOpEventArgs args)
        {
            // Contained file names are journaled only while a data file is being moved and the
            // mover asks for it.
            if (args.UpdateJournal && doDataFile > 0)
            {
                string desc = args.Node.Name.FullName;
                Journal.Message(desc, JournalLevel.Verbose);
            }

            string desc2 = string.Format("Renaming {0}\nfrom folder {1}", args.Node.Name.BasenameExt, args.Node.Name.Path);
            // Bytes accumulate across nodes, and OnProgressBytes scales curSize against totSize to
            // a value from 0 to 1000.
            curSize += args.Bytes;
            OnProgressBytes(desc2, curSize, totSize);
        }

        private void rename_AfterNodeOp(object sender, NodeOpEventArgs args)
        {
            // Matches the increment made in rename_BeforeNodeOp for a node that succeeded; a
            // node that failed goes to rename_CleanupNodeOp instead.
            Journal.DecrementLevel(JournalLevel.Detail);

            if (args.Node is DataFileNode)
                doDataFile--;
        }

        private void rename_CleanupNodeOp(object sender, ExceptionNodeOpEventArgs args)
        {
            // Undoes the indent from rename_BeforeNodeOp, then records the node and its error; the
            // exception is not rethrown here.
            Journal.DecrementLevel(JournalLevel.Detail);

            Journal.Message(string.Format("Did not rename {0}.", args.Node.Name.FullName), JournalLevel.Detail);
            Journal.Error(args.NodeException.Message);

            if (args.Node is DataFileNode)
                doDataFile--;
        }


        /// <summary>
        /// Its events are wired once in the constructor.
        /// </summary>
        private MoveNodes move;
        private ulong curSize;
        private ulong totSize;
        private int doDataFile;

        private ResourceManager resourceManager;
    }
}
