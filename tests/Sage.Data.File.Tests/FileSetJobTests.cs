/*
 * Each test works in its own temporary folder that SetUp seeds with four text files under src, one
 * of them in src/skip. Each file holds "This is " plus its relative path, so copies, moves and
 * extracts can be checked by their content. Operations follow the order Validate, check Valid,
 * then Execute, and report through Journal.Summary and Journal.Detail; Run bundles that order for
 * the tests that expect success. Names reduces a FileSet to the sorted full names of its file and
 * data-file nodes.
 */
using System;
using System.IO;
using NUnit.Framework;

namespace Sage.Data.File
{
    /// <summary>
    /// One test per job of the part that the first commit's tests leave out, on "/" paths in a
    /// folder made for each test: file sets from include/exclude specs saved and loaded as XML;
    /// copy, move, rename and delete through their life cycle; archive and extract; file locks;
    /// FileSetViewer.Dump.
    /// </summary>
    [TestFixture]
    public class FileSetJobTests
    {
        private string _root;

        [SetUp]
        public void Make()
        {
            _root = Path.Combine(Path.GetTempPath(), "FileSetJobTests-" + Guid.NewGuid().ToString("N"));
            foreach (string f in new string[] { "src/a/one.txt", "src/a/two.txt", "src/b/three.txt", "src/skip/four.txt" })
            {
                Directory.CreateDirectory(Path.GetDirectoryName(At(f)));
                // The content names the file's own relative path, which lets later asserts prove
                // where a file came from.
                System.IO.File.WriteAllText(At(f), "This is " + f);
            }
        }

        [TearDown]
        public void Remove()
        {
            Directory.Delete(_root, true);
        }

        private string At(string relative)
        {
            return Path.Combine(_root, relative);
        }

        private void Put(params string[] relatives)
        {
            foreach (string f in relatives)
            {
                Directory.CreateDirectory(Path.GetDirectoryName(At(f)));
                System.IO.File.WriteAllText(At(f), "This is " + f);
            }
        }

        private static string[] Names(FileSet files)
        {
            // Match.Or keeps file and data-file nodes and leaves folders out. Sorting makes the
            // comparison independent of scan order.
            IFileSystemNode[] nodes = files.Match(Match.Or(Match.FileNode, Match.DataFileNode));
            string[] names = new string[nodes.Length];
            for (int i = 0; i < nodes.Length; i++)
            {
                names[i] = nodes[i].Name.FullName;
            }
            Array.Sort(names);
            return names;
        }

        private static void Run(Operation op)
        {
            op.Validate();
            // The journal detail is the failure message, so a failed validation shows its reason.
            Assert.IsTrue(op.Valid, op.Journal.Detail);
            op.Execute();
            StringAssert.Contains("The operation was successfully completed.", op.Journal.Summary);
        }

        [Test]
        public void SpecsSavedAndLoaded()
        {
            FileSystemName root = new FileSystemName(At("src/a/one.txt"));
            Assert.IsTrue(root.IsAbsolute);
            // For paths of the "/" form, the volume is "/" itself.
            Assert.AreEqual("/", root.Volume);
            Assert.AreEqual(At("src/a/one.txt"), root.FullName);

            FileSystemScanner scanner = new FileSystemScanner(new string[] { At("src") + "/**/*.txt" }, new string[] { "**/skip/**" });
            scanner.Save(At("set.xml"));
            FileSystemScanner loaded = new FileSystemScanner();
            loaded.Load(At("set.xml"));
            FileSet files = null;
            loaded.Execute(ref files);

            Assert.AreEqual(new string[] { At("src/a/one.txt"), At("src/a/two.txt"), At("src/b/three.txt") }, Names(files));
            // A folder finds only what lies in it: src/a/ holds no src/one.txt.
            DirectoryNode a = (DirectoryNode)files.Find(At("src/a") + "/");
            Assert.IsNotNull(a.Find(new FileSystemName(At("src/a/one.txt"))));
            // src/one.txt would be a sibling of the folder a, not a child, so Find returns null
            // for it.
            Assert.IsNull(a.Find(new FileSystemName(At("src/one.txt"))));
            FileSystemName none = null;
            // The == and != operators on FileSystemName must handle a null operand without
            // throwing.
            Assert.IsTrue(none == null && none != root);
        }

        [Test]
        public void ShortRootedSpec()
        {
            // "/x" is as short as "C:\x": the scan must take it, not throw.
            FileSet files = null;
            // The exclude "/x" matches nothing here, so all four files, including the one in skip,
            // stay in the set.
            new FileSystemScanner(new string[] { At("src") + "/**/*.txt" }, new string[] { "/x" }).Execute(ref files);
            Assert.AreEqual(4, Names(files).Length);
        }

        [Test]
        public void CopyMoveRenameDelete()
        {
            Directory.CreateDirectory(At("copy"));
            // A file named one.txt with the content "old" already sits in the destination, so
            // copying one.txt raises Overwrite.
            System.IO.File.WriteAllText(At("copy/one.txt"), "old");
            CopyOp copy = new CopyOp();
            copy.Include.Add(At("src/a/*.txt"));
            copy.Destination = At("copy");
            // two.txt is locked only while Validate runs, so the conditions include InUse together
            // with Overwrite.
            using (FileLock fileLock = new FileLock(At("src/a/two.txt")))
            {
                Assert.IsTrue(fileLock.Lock());
                copy.Validate();
                Assert.AreEqual(OpConditions.InUse | OpConditions.Overwrite, copy.Conditions);
            }
            // The overwrite file is flagged SKIP. After the lock is released, Revalidate is Valid
            // and counts 1 file: two.txt.
            Assert.IsTrue(copy.FilesByConditions(OpConditions.Overwrite)[0].FlagAttribute("SKIP"));
            copy.Revalidate();
            Assert.IsTrue(copy.Valid);
            Assert.AreEqual("Ready to copy 1 file to " + At("copy") + ".", copy.Summary);
            int progress = 0;
            // The handler counts Progress events; at least one must fire during Execute.
            copy.Progress += delegate { progress++; };
            copy.Execute();
            Assert.Greater(progress, 0);
            // one.txt keeps "old" because it was skipped, and the journal detail records the skip.
            Assert.AreEqual("old", System.IO.File.ReadAllText(At("copy/one.txt")));
            Assert.AreEqual("This is src/a/two.txt", System.IO.File.ReadAllText(At("copy/two.txt")));
            StringAssert.Contains("Skipping:", copy.Journal.Detail);

            MoveOp move = new MoveOp();
            move.Include.Add(At("copy/*.txt"));
            // The moved folder does not exist beforehand; after the move it holds two.txt, and
            // copy is left empty.
            move.Destination = At("moved");
            Run(move);
            Assert.IsTrue(System.IO.File.Exists(At("moved/two.txt")));
            Assert.AreEqual(0, Directory.GetFileSystemEntries(At("copy")).Length);

            RenameOp rename = new RenameOp();
            rename.Source = At("moved/two.txt");
            // A bare name as Destination renames the file in its own folder.
            rename.Destination = "second.txt";
            Run(rename);
            Assert.IsTrue(System.IO.File.Exists(At("moved/second.txt")));
            Assert.IsFalse(System.IO.File.Exists(At("moved/two.txt")));

            DeleteOp delete = new DeleteOp();
            delete.Include.Add(At("moved/**"));
            delete.Validate();
            Assert.AreEqual(delete.FinalWarning, "Deleted files cannot be recovered.");
            Run(delete);
            Assert.AreEqual(0, Directory.GetFileSystemEntries(At("moved")).Length);
        }

        [Test]
        public void RenameDataFileHoldingDataFile()
        {
            // Folders of the data file that come after the data file nested in it keep their
            // place under the new name; none is moved onto the renamed data file.
            string[] data = { "apm.dct", "AttachedFiles/master.abm", "AttachedFiles/PVData/master_abm/abm.dct",
                              "A/r.txt", "B/r.txt", "C/r.txt", "D/r.txt", "E/r.txt" };
            Put("app/master.apm");
            foreach (string f in data)
            {
                // The data folder PVData/master_apm holds the dictionary, a nested data file
                // AttachedFiles/master.abm with its own PVData, and folders A to E after it.
                Put("app/PVData/master_apm/" + f);
            }
            RenameOp rename = new RenameOp();
            rename.Source = At("app/master.apm");
            rename.Destination = "second.apm";
            Run(rename);
            Assert.AreEqual("This is app/master.apm", System.IO.File.ReadAllText(At("app/second.apm")));
            foreach (string f in data)
            {
                // Every entry, nested data file included, ends up under PVData/second_apm with
                // unchanged content.
                Assert.AreEqual("This is app/PVData/master_apm/" + f, System.IO.File.ReadAllText(At("app/PVData/second_apm/" + f)), f);
            }
        }

        [Test]
        public void DeleteInDataFolderKeepsDataFile()
        {
            // ledger.dat has a data folder, PVData/ledger_dat, holding old.tmp. Deleting *.tmp
            // must leave ledger.dat in place.
            Put("app/ledger.dat", "app/PVData/ledger_dat/old.tmp");
            DeleteOp delete = new DeleteOp();
            delete.Include.Add(At("app") + "/**/*.tmp");
            Run(delete);
            Assert.IsTrue(System.IO.File.Exists(At("app/ledger.dat")));
        }

        [Test]
        public void ArchiveAndExtract()
        {
            ArchiveOp archive = new ArchiveOp();
            archive.Include.Add(At("src") + "/**");
            // The exclude keeps src/skip out of the archive, so the restore folder has no skip
            // folder.
            archive.Exclude.Add("**/skip/**");
            archive.ArchiveName = At("backup.tsZip");
            archive.Comment = "test backup";
            Run(archive);

            ExtractOp extract = new ExtractOp();
            extract.ArchiveName = At("backup.tsZip");
            extract.Destination = At("restore");
            // The comment stored in the archive can be read before the extract runs.
            Assert.AreEqual("test backup", extract.Comment);
            Run(extract);

            foreach (string f in new string[] { "a/one.txt", "a/two.txt", "b/three.txt" })
            {
                // Entries are restored relative to src, so src/a/one.txt comes back as
                // restore/a/one.txt, byte for byte.
                Assert.AreEqual(System.IO.File.ReadAllBytes(At("src/" + f)), System.IO.File.ReadAllBytes(At("restore/" + f)), f);
            }
            Assert.IsFalse(Directory.Exists(At("restore/skip")));
        }

        [Test]
        public void FailedArchiveUnlocksFiles()
        {
            Directory.CreateDirectory(At("out"));
            ArchiveOp archive = new ArchiveOp();
            archive.Include.Add(At("src") + "/**");
            archive.ArchiveName = At("out/backup.tsZip");
            archive.Validate();
            Assert.IsTrue(archive.Valid, archive.Journal.Detail);
            // Removing the out folder after a valid Validate makes Execute fail when it writes the
            // archive. Afterwards the source files must no longer be in use.
            Directory.Delete(At("out"));
            archive.Execute();
            StringAssert.Contains("The operation did not complete.", archive.Journal.Summary);
            Assert.IsFalse(ValidateUtils.InUse(At("src/a/one.txt")));
        }

        [Test]
        public void FileLocks()
        {
            string file = At("src/a/one.txt");
            // Two locks on one file: the second fails while the first holds it and succeeds once
            // it is unlocked; the using blocks dispose both.
            using (FileLock first = new FileLock(file))
            using (FileLock second = new FileLock(file))
            {
                Assert.IsTrue(first.Lock());
                Assert.IsFalse(second.Lock());
                Assert.IsTrue(ValidateUtils.InUse(file));
                first.Unlock();
                Assert.IsTrue(second.Lock());
            }

            FileSet files = new FileSet(new string[] { file, At("src/a/two.txt") });
            IFileSystemNode[] nodes = files.Match(Match.FileNode);
            // LockAll and UnlockAll act on each node, as the InUse checks before and after show.
            NodeUtils.LockAll(nodes);
            Assert.IsTrue(ValidateUtils.InUse(file));
            NodeUtils.UnlockAll(nodes);
            Assert.IsFalse(ValidateUtils.InUse(file));
        }

        [Test]
        public void Dump()
        {
            FileSet files = null;
            new FileSystemScanner(new string[] { At("src") + "/**/*.txt" }).Execute(ref files);
            // Dump opens a modal dialog. ToolsSandbox closes it on Application.Idle and keeps its
            // tree lines in LastShown, which is joined here to find the line for three.txt.
            FileSetViewer.Dump(files);
            string shown = string.Join("\n", (string[])ToolsSandbox.LastShown.ToArray(typeof(string)));
            StringAssert.Contains("three.txt -- NAME: " + At("src/b/three.txt"), shown);
        }
    }
}
