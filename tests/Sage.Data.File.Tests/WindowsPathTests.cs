// The first commit's tests named below build their names from Windows path forms (drive letters
// such as c:, UNC shares such as \\machine\share) and expect '\' in the names FileSystemName gives
// back. FileSystemName follows the platform's own path rules (System.IO.Path), and on Linux those
// strings are not paths, so off Windows these tests are skipped, as [Platform("Win")] on each
// would skip them. The rest of their fixtures runs everywhere; tests/Sage.Data.File.Tests/
// FileSetJobTests.cs checks the same rules on "/" paths.
using System;
using NUnit.Framework;
using NUnit.Framework.Interfaces;
using NUnit.Framework.Internal;

[assembly: Sage.Data.File.WindowsPathTests(
    "Sage.Data.File.TestFileSet.Basic",
    "Sage.Data.File.TestFileSet.ContextIntersect",
    "Sage.Data.File.TestFileSet.Find",
    "Sage.Data.File.TestFileSystemName.A_Dir",
    "Sage.Data.File.TestFileSystemName.A_Dirs",
    "Sage.Data.File.TestFileSystemName.A_Path",
    "Sage.Data.File.TestFileSystemName.A_Vol",
    "Sage.Data.File.TestFileSystemName.A1_Base",
    "Sage.Data.File.TestFileSystemName.A1_BaseExt",
    "Sage.Data.File.TestFileSystemName.A1_Dir",
    "Sage.Data.File.TestFileSystemName.A1_Dirs",
    "Sage.Data.File.TestFileSystemName.A1_Ext",
    "Sage.Data.File.TestFileSystemName.A1_Path",
    "Sage.Data.File.TestFileSystemName.A1_Vol",
    "Sage.Data.File.TestFileSystemName.B_Dirs",
    "Sage.Data.File.TestFileSystemName.B_Full",
    "Sage.Data.File.TestFileSystemName.D",
    "Sage.Data.File.TestFileSystemName.E_Vol",
    "Sage.Data.File.TestFileSystemName.Relative",
    "Sage.Data.File.TestFileSystemName.Root",
    "Sage.Data.File.TestFileSystemName.UNC",
    "Sage.Data.File.TestNodes.Root",
    "Sage.Data.File.TestNodes.UncRoot")]

namespace Sage.Data.File
{
    [AttributeUsage(AttributeTargets.Assembly)]
    public class WindowsPathTestsAttribute : Attribute, IApplyToTest
    {
        private string[] _names;

        public WindowsPathTestsAttribute(params string[] names)
        {
            _names = names;
        }

        public void ApplyToTest(Test test)
        {
            if (Array.IndexOf(_names, test.FullName) != -1)
            {
                PlatformAttribute platform = new PlatformAttribute("Win");
                platform.Reason = "Windows path forms (drive letters, UNC shares, '\\' separators)";
                platform.ApplyToTest(test);
            }
            foreach (ITest child in test.Tests)
            {
                ApplyToTest((Test)child);
            }
        }
    }
}
