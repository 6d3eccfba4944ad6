/*
 * Runs the file library's operations in five ordered steps on a sample tree it writes under one
 * root folder. Main makes src, and step 1 saves its include and exclude specs as fileset.xml,
 * which steps 2 and 3 load into copy and archive operations. Steps 4 and 5 take the src folder
 * directly. Each operation goes through Validate, Report and Execute, and only a valid one is
 * executed, on a worker thread that Run polls until done. The root is kept in the static _root,
 * from which Make and the steps build paths.
 */
using System;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using Sage.Data.File;

namespace FileSets
{
    /// <summary>
    /// The five jobs of Sage.Data.File on folders and files made here, under a new folder given on
    /// the command line (default: FileSets-example in the temporary folder, made anew).
    /// </summary>
    class Program
    {
        static string _root;

        [STAThread]
        static void Main(string[] args)
        {
            // A folder given on the command line must not exist, so no existing folder of the
            // user's is deleted; the default temporary one is removed and made again.
            _root = Path.GetFullPath(args.Length > 0 ? args[0] : Path.Combine(Path.GetTempPath(), "FileSets-example"));
            if (Directory.Exists(_root))
            {
                if (args.Length > 0)
                {
                    Console.WriteLine(_root + " exists: give a folder that does not.");
                    return;
                }
                Directory.Delete(_root, true);
            }
            // Make returns the folder of the first path, here _root/src.
            string src = Make("src/ledger/2024.txt", "src/ledger/2025.txt", "src/ledger/books.dat", "src/ledger/PVData/books_dat/books.dct",
                "src/notes/readme.txt", "src/notes/todo.txt", "src/scratch/temp.log");
            Console.WriteLine("Made " + src + ": " + string.Join(" ", Tree(src)) + " (books.dat is a data file: PVData/books_dat is its folder).");

            string xml = BuildFileSet(src);
            CopyMoveRenameDelete(xml);
            ArchiveAndExtract(xml);
            Locks(src);
            Viewer(src);
        }

        /// <summary>1. A file set from include/exclude specs, saved and loaded as XML.</summary>
        static string BuildFileSet(string src)
        {
            Console.WriteLine("\n== 1. File set from wildcard specs");
            // Includes everything below src but leaves out any scratch folder, so scratch/temp.log
            // is not in the set.
            FileSystemScanner scanner = new FileSystemScanner(new string[] { src + "/**" }, new string[] { "**/scratch/**" });
            string xml = Path.Combine(_root, "fileset.xml");
            scanner.Save(xml);
            Console.WriteLine("Saved " + xml + ":\n" + System.IO.File.ReadAllText(xml));

            FileSystemScanner loaded = new FileSystemScanner();
            loaded.Load(xml);
            FileSet files = null;
            // files starts null and is filled in by reference by the scan of the loaded specs.
            loaded.Execute(ref files);
            Console.WriteLine("Loaded it and scanned: " + Names(files.Match(Match.FileNode)));
            return xml;
        }

        /// <summary>2. Copy, move, rename and delete, each through validate, summary and execute.</summary>
        static void CopyMoveRenameDelete(string xml)
        {
            Console.WriteLine("\n== 2. Copy, move, rename, delete");
            string copy = Path.Combine(_root, "copy");
            // Exists before the copy, so the copy meets a file to overwrite.
            Make("copy/ledger/2024.txt");
            Console.WriteLine("Made " + copy + "/ledger/2024.txt, so the copy would overwrite it.");

            CopyOp cop = new CopyOp();
            cop.Load(xml);
            cop.Destination = copy;
            string busy = Path.Combine(_root, "src/notes/todo.txt");
            using (FileLock fileLock = new FileLock(busy))
            {
                fileLock.Lock();
                Console.WriteLine("Locked " + busy + " and validated the copy on a ValidationThreadManager thread:");
                // Run returns only once the validation thread has stopped, so Report sees its
                // results.
                Run(new ValidationThreadManager(cop));
                Report(cop);
            }
            Console.WriteLine("Released the lock; revalidated:");
            cop.Revalidate();
            Report(cop);
            // Each size comes back as a number and a unit, both as strings.
            string required, requiredUnits, free, freeUnits;
            cop.GetRequiredSpace(out required, out requiredUnits);
            cop.GetAvailableSpace(out free, out freeUnits);
            Console.WriteLine("Free space: needs {0} {1}, has {2} {3}.", required, requiredUnits, free, freeUnits);
            Execute(cop);

            MoveOp mop = new MoveOp();
            mop.Include.Add(copy + "/notes/*.txt");
            mop.Destination = Path.Combine(_root, "moved");
            Validate(mop);
            Execute(mop);

            RenameOp rop = new RenameOp();
            rop.Source = Path.Combine(_root, "moved/todo.txt");
            // Destination is given as a name only, not a path.
            rop.Destination = "done.txt";
            Validate(rop);
            Execute(rop);

            DeleteOp dop = new DeleteOp();
            // Everything below copy; the count printed afterwards shows what is left in it.
            dop.Include.Add(copy + "/**");
            Validate(dop);
            Console.WriteLine("Final warning: " + dop.FinalWarning);
            Execute(dop);
            Console.WriteLine(copy + " now holds " + Directory.GetFileSystemEntries(copy).Length + " entries.");
            Console.WriteLine("Files under " + _root + ": " + string.Join(" ", Tree(_root)));
        }

        /// <summary>3. Archive the file set to a .tsZip and extract it to another folder.</summary>
        static void ArchiveAndExtract(string xml)
        {
            Console.WriteLine("\n== 3. Archive and extract");
            ArchiveOp aop = new ArchiveOp();
            aop.Load(xml);
            aop.ArchiveName = Path.Combine(_root, "backup.tsZip");
            aop.Comment = "Backup of src made by the FileSets example";
            Validate(aop);
            Execute(aop);

            ExtractOp eop = new ExtractOp();
            eop.ArchiveName = aop.ArchiveName;
            eop.Destination = Path.Combine(_root, "restore");
            // Comment and Files are read from the archive before the extract is validated or run.
            Console.WriteLine("Archive comment: " + eop.Comment);
            // Match.Or takes file and data-file nodes alike, so data files such as books.dat are
            // listed too.
            Console.WriteLine("Archive holds: " + Names(eop.Files.Match(Match.Or(Match.FileNode, Match.DataFileNode))));
            Validate(eop);
            Execute(eop);

            string src = Path.Combine(_root, "src");
            bool same = true;
            foreach (string f in Tree(src))
            {
                string back = Path.Combine(eop.Destination, f);
                bool match = System.IO.File.Exists(back) && System.IO.File.ReadAllText(back) == System.IO.File.ReadAllText(Path.Combine(src, f));
                // A file under scratch was excluded from the file set, so its absence does not
                // count against the match; any other file must exist and hold the same text.
                same &= match || f.StartsWith("scratch/");
                Console.WriteLine("  {0}: {1}", f, match ? "restored, same bytes" : "not restored");
            }
            Console.WriteLine(same ? "The restored files match the originals." : "The restored files differ.");
        }

        /// <summary>4. File locks, one at a time and over the nodes of a file set.</summary>
        static void Locks(string src)
        {
            Console.WriteLine("\n== 4. File locks");
            string file = Path.Combine(src, "ledger/2024.txt");
            using (FileLock first = new FileLock(file))
            using (FileLock second = new FileLock(file))
            {
                // The second lock on the same file is tried while the first is held, then tried
                // again after the first is released.
                Console.WriteLine("First lock: " + first.Lock() + ", second lock: " + second.Lock() + ", in use: " + ValidateUtils.InUse(file));
                first.Unlock();
                Console.WriteLine("After unlock: second lock " + second.Lock() + ".");
            }

            // Directory.GetFiles is not recursive here, so the set holds only the files directly
            // in ledger, not the dictionary under PVData.
            FileSet files = new FileSet(Directory.GetFiles(Path.Combine(src, "ledger")));
            IFileSystemNode[] nodes = files.Match(Match.FileNode);
            NodeUtils.LockAll(nodes);
            Console.WriteLine("NodeUtils.LockAll: " + nodes.Length + " files in use: " + ValidateUtils.InUse(nodes[0].Name.FullName) + ", " + ValidateUtils.InUse(nodes[1].Name.FullName));
            NodeUtils.UnlockAll(nodes);
            Console.WriteLine("NodeUtils.UnlockAll: in use: " + ValidateUtils.InUse(nodes[0].Name.FullName) + ", " + ValidateUtils.InUse(nodes[1].Name.FullName));
        }

        /// <summary>5. FileSetViewer.Dump; a timer reads the tree it shows, then closes it.</summary>
        static void Viewer(string src)
        {
            Console.WriteLine("\n== 5. FileSetViewer.Dump");
            FileSet files = null;
            new FileSystemScanner(new string[] { src + "/**" }).Execute(ref files);
            // A Windows Forms timer, whose Tick runs on this thread's message loop, so the handler
            // can walk Application.OpenForms and close the viewer; it stops itself first so it
            // runs once.
            System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer();
            timer.Interval = 500;
            timer.Tick += delegate
            {
                timer.Stop();
                foreach (Form form in Application.OpenForms)
                {
                    if (form is FileSetViewer)
                    {
                        Console.WriteLine("The viewer \"" + form.Text + "\" shows:");
                        foreach (Control c in form.Controls)
                        {
                            if (c is TreeView)
                            {
                                Print(((TreeView)c).Nodes, "  ");
                            }
                        }
                        form.Close();
                        break;
                    }
                }
            };
            timer.Start();
            FileSetViewer.Dump(files);
            Console.WriteLine("Closed the viewer.");
        }

        /// <summary>
        /// Prints each node, then its children two spaces further in, depth first.
        /// </summary>
        static void Print(TreeNodeCollection nodes, string indent)
        {
            foreach (TreeNode node in nodes)
            {
                Console.WriteLine(indent + node.Text);
                Print(node.Nodes, indent + "  ");
            }
        }

        static void Validate(Operation op)
        {
            Console.WriteLine("Validating " + op.GetType().Name + ":");
            op.Validate();
            Report(op);
        }

        static void Report(Operation op)
        {
            Console.WriteLine("  state {0}, conditions {1}, valid {2}", op.State, op.Conditions, op.Valid);
            // Reports these four conditions only, in this order; a file flagged SKIP is marked as
            // skipped.
            foreach (OpConditions cond in new OpConditions[] { OpConditions.InUse, OpConditions.Overwrite, OpConditions.FreeSpace, OpConditions.CorruptData })
            {
                foreach (IFileSystemNode node in op.FilesByConditions(cond))
                {
                    Console.WriteLine("  {0}: {1}{2}", cond, node.Name.FullName, node.FlagAttribute("SKIP") ? " (skipped)" : "");
                }
            }
        }

        /// <summary>Runs the operation on an ExecuteThreadManager thread, printing each new step of its progress, then its journal.</summary>
        static void Execute(Operation op)
        {
            // Each double newline of the summary becomes a space, so it prints on one line.
            Console.WriteLine("Summary: " + op.Summary.Replace("\n\n", " "));
            if (!op.Valid)
            {
                Console.WriteLine("Not executed.");
                return;
            }
            // last is captured per call, so each operation starts with no step seen; a progress
            // event is printed only when the first line of its description changes.
            string last = null;
            op.Progress += delegate (object sender, ProgressEventArgs e)
            {
                string step = e.Description.Split('\n')[0];
                if (step != last)
                {
                    // Percent of the range: a Value of 3 in 0..12 gives 100 * 3 / 12 = 25; an
                    // empty range, with MinValue equal to MaxValue, prints 100 instead of dividing
                    // by zero.
                    Console.WriteLine("  progress {0,3}%: {1}", e.MaxValue == e.MinValue ? 100 : 100 * (e.Value - e.MinValue) / (e.MaxValue - e.MinValue), step);
                    last = step;
                }
            };
            Run(new ExecuteThreadManager(op));
            Console.WriteLine("Journal summary:\n" + Indent(op.Journal.Summary));
            Console.WriteLine("Journal detail:\n" + Indent(op.Journal.Detail));
        }

        /// <summary>
        /// Starts the manager's thread and blocks, polling every 10 ms, until it stops running; the
        /// caller then sees the operation's final state.
        /// </summary>
        static void Run(Sage.Threading.ThreadManager thread)
        {
            thread.Invoke();
            while (thread.ThreadRunning())
            {
                Thread.Sleep(10);
            }
        }

        static string Indent(string text)
        {
            // Trailing white space is dropped before each line gets the prefix, so "a" and "b" on
            // two lines with a final newline become "  | a" and "  | b" with no empty last line.
            return "  | " + text.TrimEnd().Replace("\n", "\n  | ");
        }

        /// <summary>Makes each file (a path under the root) holding its own name; returns the folder of the first.</summary>
        static string Make(params string[] files)
        {
            foreach (string f in files)
            {
                string path = Path.Combine(_root, f);
                Directory.CreateDirectory(Path.GetDirectoryName(path));
                System.IO.File.WriteAllText(path, "This is " + f + ".\n");
            }
            // The top folder of the first path: "src/notes/readme.txt" would give _root/src.
            return Path.Combine(_root, files[0].Split('/')[0]);
        }

        static string Names(IFileSystemNode[] nodes)
        {
            string[] names = new string[nodes.Length];
            for (int i = 0; i < nodes.Length; i++)
            {
                names[i] = nodes[i].Name.FullName;
            }
            // Sorted, so the printed list does not depend on the order of the nodes.
            Array.Sort(names);
            return string.Join(" ", names);
        }

        /// <summary>The files below a folder, relative to it, sorted.</summary>
        static string[] Tree(string dir)
        {
            string[] files = Directory.GetFiles(dir, "*", SearchOption.AllDirectories);
            for (int i = 0; i < files.Length; i++)
            {
                // Cuts the folder and the separator after it, leaving each path relative to dir.
                files[i] = files[i].Substring(dir.Length + 1);
            }
            Array.Sort(files);
            return files;
        }
    }
}
