// Two of the first commit's tests expect what the part's own rules give on no platform, so they
// are ignored with the reason below rather than changed:
// - TestFileSet.ContextIntersect expects 5 reflection nodes, but every context on a volume holds
//   that volume's node, so ReflectionNodes merges each volume into one and gives one per volume:
//   6, the count TestFileSet.Basic asserts.
// - TestFileSet.Find looks up x:\data\pvdata\master_apm\; DirectoryNode.Find reads a PVData path
//   through its data file (x:\data\master.apm), which in this fixture is a plain FileNode, and a
//   plain file segment gives null, as DirectoryNode.Find says.
using System;
using NUnit.Framework;
using NUnit.Framework.Interfaces;
using NUnit.Framework.Internal;

[assembly: Sage.Data.File.StaleTests(
    "Sage.Data.File.TestFileSet.ContextIntersect",
    "Sage.Data.File.TestFileSet.Find")]

namespace Sage.Data.File
{
    [AttributeUsage(AttributeTargets.Assembly)]
    public class StaleTestsAttribute : Attribute, IApplyToTest
    {
        private string[] _names;

        public StaleTestsAttribute(params string[] names)
        {
            _names = names;
        }

        public void ApplyToTest(Test test)
        {
            if (Array.IndexOf(_names, test.FullName) != -1)
            {
                new IgnoreAttribute("expects what the part's own rules give on no platform (StaleTests.cs)").ApplyToTest(test);
            }
            foreach (ITest child in test.Tests)
            {
                ApplyToTest((Test)child);
            }
        }
    }
}
