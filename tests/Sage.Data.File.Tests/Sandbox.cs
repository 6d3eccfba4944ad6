// The data the first commit's tests read from their sandboxes, which are not in the tree: where
// TS_SANDBOX or ts_psg is unset, it is pointed at a temporary folder made here, one set-up per
// namespace of fixtures. The FileSetViewer dialogs the tests open are closed once shown, as a
// person would, noting the lines of the tree each showed.
using System;
using System.IO;
using System.Windows.Forms;
using ICSharpCode.SharpZipLib.Zip;
using NUnit.Framework;

namespace LandaTec.CompressionPlus
{
    /// <summary>
    /// TS_SANDBOX: Data\FileToolTest.tsZip (a zip with a comment) and Data\Construction Sample Data
    /// with .a* and .b* files, for TestCP5.
    /// </summary>
    [SetUpFixture]
    public class Cp5Sandbox
    {
        private string _root;

        [OneTimeSetUp]
        public void Make()
        {
            if (Environment.GetEnvironmentVariable("TS_SANDBOX") != null)
            {
                return;
            }

            _root = Path.Combine(Path.GetTempPath(), "TS_SANDBOX-" + Guid.NewGuid().ToString("N"));
            string data = Path.Combine(_root, "Data");
            string sample = Path.Combine(data, "Construction Sample Data");
            Directory.CreateDirectory(sample);
            foreach (string name in new string[] { "Jobs.apm", "Costs.abm", "Bids.bdt", "Notes.txt" })
            {
                System.IO.File.WriteAllText(Path.Combine(sample, name), "sample " + name);
            }
            using (ZipOutputStream zip = new ZipOutputStream(System.IO.File.Create(Path.Combine(data, "FileToolTest.tsZip"))))
            {
                zip.SetComment("File tool test archive");
                foreach (string name in new string[] { "Jobs.apm", "Notes.txt" })
                {
                    zip.PutNextEntry(new ZipEntry("Construction Sample Data/" + name));
                    byte[] bytes = System.IO.File.ReadAllBytes(Path.Combine(sample, name));
                    zip.Write(bytes, 0, bytes.Length);
                }
            }
            Environment.SetEnvironmentVariable("TS_SANDBOX", _root);
        }

        [OneTimeTearDown]
        public void Remove()
        {
            if (_root != null)
            {
                Directory.Delete(_root, true);
                Environment.SetEnvironmentVariable("TS_SANDBOX", null);
            }
        }
    }
}

namespace Sage.Data.File
{
    /// <summary>
    /// ts_psg: Core\Data\tsFileTools holding the 41 .cs files that TestFileSystemScanner counts
    /// with its spec tsFileTools\**\*.cs, which takes the files in folders below tsFileTools; a
    /// file of another kind sits beside them.
    /// </summary>
    [SetUpFixture]
    public class ToolsSandbox
    {
        private string _root;

        [OneTimeSetUp]
        public void Make()
        {
            Application.Idle += CloseDialogs;
            if (Environment.GetEnvironmentVariable("ts_psg") != null)
            {
                return;
            }

            _root = Path.Combine(Path.GetTempPath(), "ts_psg-" + Guid.NewGuid().ToString("N"));
            string tools = Path.Combine(_root, "Core", "Data", "tsFileTools");
            string[] folders = { Path.Combine(tools, "Nodes"), Path.Combine(tools, "Utility"), Path.Combine(tools, "LandaTec", "CompressionPlus") };
            for (int i = 0; i < 41; i++)
            {
                string folder = folders[i % folders.Length];
                Directory.CreateDirectory(folder);
                System.IO.File.WriteAllText(Path.Combine(folder, "Source" + i + ".cs"), "// " + i);
            }
            System.IO.File.WriteAllText(Path.Combine(tools, "Readme.txt"), "not a source file");
            Environment.SetEnvironmentVariable("ts_psg", _root);
        }

        [OneTimeTearDown]
        public void Remove()
        {
            Application.Idle -= CloseDialogs;
            if (_root != null)
            {
                Directory.Delete(_root, true);
                Environment.SetEnvironmentVariable("ts_psg", null);
            }
        }

        /// <summary>The tree lines of the last dialog closed.</summary>
        public static System.Collections.ArrayList LastShown = new System.Collections.ArrayList();

        private static void CloseDialogs(object sender, EventArgs e)
        {
            foreach (Form form in new System.Collections.ArrayList(Application.OpenForms))
            {
                if (form.Modal && form.Visible)
                {
                    LastShown.Clear();
                    foreach (Control c in form.Controls)
                    {
                        if (c is TreeView)
                        {
                            Note(((TreeView)c).Nodes);
                        }
                    }
                    form.Close();
                }
            }
        }

        private static void Note(TreeNodeCollection nodes)
        {
            foreach (TreeNode node in nodes)
            {
                LastShown.Add(node.Text);
                Note(node.Nodes);
            }
        }
    }
}
