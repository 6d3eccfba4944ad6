using System;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.IO;
using System.Resources;
using System.Text;
using System.Windows.Forms;

using LandaTec.CompressionPlus;

namespace Sage.Data.File
{
    /// <summary>
    /// Extracts restore files from an archive to a destination folder.
    /// </summary>
    public class ExtractOp : WithDestOperation
    {
        private string _archive;        // the input archive
        private string _comment;        // comment for this archive
        private ProgressHandler _phandler;  // progress handler
        private DeleteNodes delete;     // deletion machinery
        private int curFiles;           // current file being processed
        private int totFiles;           // total number of files to process
        private ulong curCompSize;      // current offset in the zip archive
        private ulong totCompSize;      // total size of zip archive that might be processed
        private ResourceManager resourceManager;

        private const string ExtractSwitches = "-d -o -r+ -.L";

        /// <summary>
        /// Create an ExtractOp.
        /// </summary>
        public ExtractOp()
        {
            _archive = string.Empty;
            _comment = string.Empty;
            _phandler = new ProgressHandler(Extract_Progress);

            delete = new DeleteNodes();
            delete.UpdateNodeOp += new UpdateNodeOpHandler(delete_UpdateNodeOp);
            delete.AfterNodeOp += new NodeOpHandler(delete_AfterNodeOp);
            resourceManager = new ResourceManager("Sage.Data.File.Strings", System.Reflection.Assembly.GetExecutingAssembly());
        }

        /// <summary>
        /// Get or set the archive name being processed.
        /// </summary>
        public string ArchiveName
        {
            [DebuggerStepThrough]
            get
            {
                return _archive;
            }
            [DebuggerStepThrough]
            set
            {
                // A null archive name is stored as an empty one. An empty name clears the comment
                // and the file list, and any other name reloads both from the archive.
                _archive = (value == null) ? string.Empty : value;

                if (_archive != string.Empty)
                {
                    LoadData();
                }
                else
                {
                    _comment = string.Empty;
                    Files.Clear();
                }
            }
        }

        /// <summary>
        /// Return the comment stored with an archive.
        /// </summary>
        public string Comment
        {
            [DebuggerStepThrough]
            get
            {
                return _comment;
            }
        }

        /// <summary>
        /// Load the control file names from the archive.
        /// </summary>
        private void LoadData()
        {
            // Any failure to open or read the archive leaves an empty file list and comment, so
            // the operation has nothing to act on.
            try
            {
                Files.Clear();

                using (LandaTec.CompressionPlus.CP5 cp5 = new LandaTec.CompressionPlus.CP5())
                using (LandaTec.CompressionPlus.CP5.Zip archive = new LandaTec.CompressionPlus.CP5.Zip(cp5, _archive, LandaTec.CompressionPlus.CP5.OpenMode.OpenReadOnly))
                {
                    _comment = archive.Comment;
                    foreach (LandaTec.CompressionPlus.CP5.ZipEntry e in archive)
                    {
                        // Each node records the uncompressed and compressed entry sizes. These
                        // sizes drive the later free-space check and the progress reporting.
                        IFileSystemNode fileNode = Files.Add(e.Name);
                        fileNode.Attributes["FILE_SIZE"] = e.Size;
                        fileNode.Attributes["COMP_FILE_SIZE"] = e.CompressedSize;
                    }
                }
                DataFileTransform.Execute(Files);
                VolumeNode volNode = Files.RelativeVolume;
                if (volNode != null)
                {
                    // The transformed relative volume is marked non-virtual.
                    volNode.Attributes["VIRTUAL"] = false;
                }
            }
            catch
            {
                _comment = string.Empty;
                Files.Clear();
            }
        }

        /// <summary>
        /// Invalidate the set of files to be operated on.  Nothing invalidated.
        /// </summary>
        protected override void InvalidateFiles()
        {
        }

        /// <summary>
        /// Implements scanning for work to be done.
        /// </summary>
        protected override void DoScan()
        {
            OnProgress("Adding associated control files...", 0, 100, 0);

            Journal.Message("Adding control files.", JournalLevel.Verbose);
            IFileSystemNode[] matchFiles = AddControlFiles.Execute(Files);
            JournalizeNodes(matchFiles);

            OnProgress("... finished adding associated control files.", 0, 100, 100);
        }

        /// <summary>
        /// Source in use check.  Nothing is checked.
        /// </summary>
        /// <param name="revalidate">TRUE if we should revalidate, FALSE if we shouldn't</param>
        /// <returns>FALSE always</returns>
        protected override bool DoValidateSourceInUse(bool revalidate)
        {
            return false;
        }

        /// <summary>
        /// Check that there's sufficient free space at the destination
        /// to perform this operation.
        /// </summary>
        /// <returns>TRUE if okay, FALSE if validation error.</returns>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "args")]
        protected override bool DoValidateFreeSpace(bool revalidate)
        {
            // Decorate before calling the base function

            if (!revalidate)
            {
                FileSet destFiles = ComputeDestinationFiles("Checking for available space.");
                DecorateFileInfo.FileSize(destFiles, false);
            }

            // true is passed even when revalidate is false, because the sizes have just been
            // decorated.
            return base.DoValidateFreeSpace(true);
        }

        /// <summary>
        /// Return the source file base.
        /// </summary>
        /// <returns>Empty string.</returns>
        protected override string SourceBase()
        {
            return string.Empty;
        }

        /// <summary>
        /// Return a string summarizing the operation.
        /// </summary>
        /// <returns>Summary</returns>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "args")]
        protected override string GetSummary()
        {
            IFileSystemNode[] matchFiles = Files.Match(
                        Match.Or(Match.FileNode, Match.DataFileNode),
                        Match.NoSkip);
            string fileString = resourceManager.GetString("FILE");
            // The singular resource string is used only for exactly one file, and zero files also
            // use the plural.
            if (matchFiles.Length != 1)
            {
                fileString = resourceManager.GetString("FILES");
            }

            return string.Format(resourceManager.GetString("EXTRACT_READY"),
                matchFiles.Length, fileString, ArchiveName, Destination);
        }

        #region Delete handler events

        private void delete_AfterNodeOp(object sender, NodeOpEventArgs args)
        {
            curFiles++;
        }

        private void delete_UpdateNodeOp(object sender, UpdateNodeOpEventArgs args)
        {
            string message = string.Format(
                "Removing file {0} selected for overwrite\nfrom folder {1}...",
                args.Node.Name.BasenameExt, args.Node.Name.Path);
            ScaledProgress(message, 0, totFiles, 0, 5, curFiles);
        }

        #endregion

        #region Extract Progress

        /// <summary>
        /// Handle extraction progress.
        /// </summary>
        private void Extract_Progress(
            [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", MessageId = "0")]
            [SuppressMessage("Microsoft.Usage", "CA1801:ReviewUnusedParameters", MessageId = "0")]
            object sender,
            [SuppressMessage("Microsoft.Usage", "CA1801:ReviewUnusedParameters", MessageId = "args")]
            ProgressEventArgs args)
        {
            ulong curOverallSize;

            // A progress event whose value equals its max marks one archive entry as finished, so
            // its size is added to the running total once; partial events are added on top without
            // being stored, so one entry is never counted twice.
            if (args.Value == args.MaxValue)
            {
                // ... File done ...
                curCompSize += (ulong)args.Value;
                curOverallSize = curCompSize;
            }
            else
            {
                curOverallSize = curCompSize + (ulong)args.Value;
            }

            int curPerCent = 0;
            if (totCompSize > 0)
            {
                // Progress is kept in hundredths of a percent. For example, 3,000 of 12,000 bytes
                // done gives 10000 * 3000 / 12000 = 2500. The multiply is done in ulong, so large
                // archives do not overflow an int.
                curPerCent = (int)(10000ul * curOverallSize / totCompSize);
            }
            else
            {
                // If the total size is zero, the bar is shown as full instead of dividing by zero.
                curPerCent = 10000;
            }
            // Extraction fills the part of the bar from 5 to 100. Removing overwritten files fills
            // the part from 0 to 5.
            ScaledProgress("Extracting files: " + args.Description,
                0, 10000, 5, 100, curPerCent);
        }

        #endregion

        /// <summary>
        /// Runs the actual operation.
        /// </summary>
        protected override void DoOperation()
        {
            FileSet destFiles = ComputeDestinationFiles("Extracting files.");

            // Existing destination files that meet the overwrite condition are deleted before the
            // archive is extracted, so the extract writes to paths that are already clear.
            IFileSystemNode[] deleteFiles = destFiles.Match(Match.OverwriteCondition,
                Match.NoSkip);
            // These counters feed the delete progress handlers, so they must be reset before the
            // delete runs.
            curFiles = 0;
            totFiles = deleteFiles.Length;
            delete.Execute(deleteFiles);

            // The running compressed total is reset before each extract. Files.Size is used as the
            // total, so the percentage comes from the sizes found when the archive was loaded.
            curCompSize = 0;
            totCompSize = Files.Size;
            Journal.Message("Restoring:", JournalLevel.Detail);
            Journal.IncrementLevel(JournalLevel.Detail);
            using (LandaTec.CompressionPlus.CP5 cp5 = new LandaTec.CompressionPlus.CP5())
            using (LandaTec.CompressionPlus.CP5.Zip archive = new LandaTec.CompressionPlus.CP5.Zip(cp5, _archive, LandaTec.CompressionPlus.CP5.OpenMode.OpenReadOnly))
            {
                // The handler is detached after the extract, so a later run on this object does
                // not get events from an old archive.
                archive.Progress += _phandler;
                archive.Extract(Destination, Spec(Files), null, ExtractSwitches);
                archive.Progress -= _phandler;
            }
            JournalizeExtractedFiles();
            Journal.DecrementLevel(JournalLevel.Detail);
        }
        private void JournalizeExtractedFiles()
        {
            IFileSystemNode[] dataNodes = Files.Match(Match.DataFileNode, Match.NoSkip);
            WriteDataFilesToJournal(dataNodes, JournalLevel.Detail);
            IFileSystemNode[] fileNodes = Files.Match(Match.FileNode, Match.NoSkip);
            WriteFilesToJournal(fileNodes, JournalLevel.Detail);
        }
        /// <summary>
        /// Derive the .zip file specification from the given
        /// file set.
        /// </summary>
        /// <param name="files">Files to use to derive the specification.</param>
        /// <returns>LandaTec file specification.</returns>
        private static string Spec(FileSet files)
        {
            StringBuilder sb = new StringBuilder();

            IFileSystemNode[] m = files.Match(
                Match.Or(Match.FileNode, Match.DataFileNode),
                Match.NoSkip);
            // Every name is quoted and followed by a space, so names containing spaces stay whole
            // in the LandaTec file list.
            foreach (IFileSystemNode n in m)
            {
                if (n is DataFileNode)
                {
                    SpecDataFile((DataFileNode)n, sb);
                }
                else
                {
                    sb.AppendFormat("\"{0}\" ", n.Name.FullName);
                }
            }
            return sb.ToString();
        }
        /// <summary>
        /// The member files of a data file are listed first, recursing into nested data files, and
        /// the data file itself is listed last. Its nodes are matched without the NoSkip filter.
        /// </summary>
        private static void SpecDataFile(DataFileNode dfNode, StringBuilder sb)
        {
            IFileSystemNode[] m = dfNode.Data.Match(
                Match.Or(Match.FileNode, Match.DataFileNode));
            foreach (IFileSystemNode n in m)
            {
                if (n is DataFileNode)
                {
                    SpecDataFile((DataFileNode)n, sb);
                }
                else
                {
                    sb.AppendFormat("\"{0}\" ", n.Name.FullName);
                }
            }
            sb.AppendFormat("\"{0}\" ", dfNode.Name.FullName);
        }
    }
}
