/*
 * Builds an operation's file set by scanning the file system from include and exclude
 * specifications, which can be loaded from and saved to XML. DoScan runs four stages on the file
 * set in order: the scanner, adding associated files, expanding wildcards and identifying data
 * files. It polls for a cancel after each stage. Progress from the scanner and from the population
 * transform is rescaled into slices of one overall bar, and the stages report fixed percentages in
 * between.
 */
using System;
using System.Xml;

namespace Sage.Data.File
{
    public abstract class ScannerOperation : Operation
    {
        public ScannerOperation()
            : base()
        {
            _scanner = new FileSystemScanner();
            _scanner.Progress += new ProgressHandler(scanner_Progress);

            _populationTransform = new PopulationTransform();
            _populationTransform.Scanner.Progress += new ProgressHandler(populationTransform_Progress);
        }

        /// <summary>
        /// Include and Exclude are the scanner's own sets, so edits here change what the next scan
        /// finds; a scan runs only while the Scan condition is set.
        /// </summary>
        public FileSet Include
        {
            get
            {
                return _scanner.Include;
            }
        }

        public FileSet Exclude
        {
            get
            {
                return _scanner.Exclude;
            }
        }

        public virtual void Load(string filename)
        {
            _scanner.Load(filename);
        }

        public virtual void Load(XmlNode fileset)
        {
            _scanner.Load(fileset);
        }

        public virtual void Save(string filename)
        {
            _scanner.Save(filename);
        }

        public virtual string ToXml()
        {
            return _scanner.Xml;
        }



        /// <summary>
        /// Writes information on the file system scanner to the journal.
        /// </summary>
        private void JournalizeScanner()
        {
            // Lists only the non-virtual nodes of each specification set, and writes None for a
            // set with no volumes.
            const JournalLevel level = JournalLevel.Verbose;

            Journal.Message("Include specifications:", level);
            Journal.IncrementLevel(level);

            if (_scanner.Include.VolumeCount == 0)
            {
                Journal.Message("None", level);
            }
            else
            {
                IFileSystemNode[] nodes = _scanner.Include.Match(new FileContextMatch[] { Match.NonVirtual });
                foreach (IFileSystemNode node in nodes)
                {
                    Journal.Message(node.Name.FullName, level);
                }
            }

            Journal.DecrementLevel(level);
            Journal.Message("Exclude specifications:", level);
            Journal.IncrementLevel(level);

            if (_scanner.Exclude.VolumeCount == 0)
            {
                Journal.Message("None", level);
            }
            else
            {
                IFileSystemNode[] nodes = _scanner.Exclude.Match(new FileContextMatch[] { Match.NonVirtual });
                foreach (IFileSystemNode node in nodes)
                {
                    Journal.Message(node.Name.FullName, level);
                }
            }

            Journal.DecrementLevel(level);
        }

        /// <summary>
        /// Writes each node's full path one Verbose level in, or None for a null or empty array.
        /// </summary>
        protected void JournalizeNodes(IFileSystemNode[] nodes)
        {
            Journal.IncrementLevel(JournalLevel.Verbose);
            if ((nodes == null) || (nodes.Length == 0))
            {
                Journal.Message("None", JournalLevel.Verbose);
            }
            else
            {
                foreach (IFileSystemNode node in nodes)
                {
                    Journal.Message(node.Name.FullName, JournalLevel.Verbose);
                }
            }
            Journal.DecrementLevel(JournalLevel.Verbose);
        }

        protected override void DoScan()
        {
            // The stages work on the operation's own file set, which is passed to the scanner by
            // reference.
            FileSet searchSet = Files;

            // Scan using the scanner.
            //
            Journal.Message("Scanning for search specifications.", JournalLevel.Verbose);
            Journal.IncrementLevel(JournalLevel.Verbose);
            JournalizeScanner();
            _scanner.Execute(ref searchSet);
            Journal.DecrementLevel(JournalLevel.Verbose);
            // A cancel between stages leaves the set partly built. Validate sees the same request
            // and returns before clearing the Scan bit, so the next pass scans again.
            if (TerminateOperation())
            {
                return;
            }

            // Find associated files.
            //
            OnProgress("Adding associated files...", 0, 100, 61);
            // Fixed reports mark 61 to 70 percent for this stage, while the scanner's own progress
            // fills 0 to 60.
            Journal.Message("Adding associated files.", JournalLevel.Verbose);
            IFileSystemNode[] associated = AddAssociatedFiles.Execute(searchSet);
            JournalizeNodes(associated);
            OnProgress("...finished adding associated files.", 0, 100, 70);
            if (TerminateOperation())
            {
                return;
            }

            // Expand wildcards.
            //
            OnProgress("Expanding wildcards...", 0, 100, 71);
            Journal.Message("Expanding wildcards.", JournalLevel.Verbose);
            // The transform's scanner reports through populationTransform_Progress, which places
            // it at 70 to 80 percent of the bar.
            _populationTransform.Execute(searchSet);
            OnProgress("...finished expanding wildcards.", 0, 100, 90);
            if (TerminateOperation())
            {
                return;
            }

            // Identify data files.
            //
            OnProgress("Identifying data files...", 0, 100, 91);
            Journal.Message("Identifying data files.", JournalLevel.Verbose);
            DataFileTransform.Execute(searchSet);
            OnProgress("...finished identifying data files.", 0, 100, 100);

            TerminateOperation();
        }

        private void scanner_Progress(object sender, ProgressEventArgs args)
        {
            // Scanner progress fills 0 to 60 percent of the bar on the 0 to 10000 scale, so a scan
            // halfway done reports 3000.
            ScaledProgress(args, "Scan: ", 0, 60);
        }

        private void populationTransform_Progress(object sender, ProgressEventArgs args)
        {
            ScaledProgress(args, "Populate: ", 70, 80);
        }

        private FileSystemScanner _scanner;
        private PopulationTransform _populationTransform;
    }
}
