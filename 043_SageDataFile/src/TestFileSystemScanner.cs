/*
 * Runs FileSystemScanner over a folder below the path in the ts_psg environment variable and
 * collects the result in a FileSet passed by reference. The scanner is set up either by an XML
 * fileset or by an array of include patterns. Only ScanDirectory asserts anything; the XML tests
 * pass unless the scan throws.
 */
using System;
using NUnit.Framework;

namespace Sage.Data.File
{
    /// <summary>
    /// Summary description for FileSystemScannerTest.
    /// </summary>
    [TestFixture]
    public class TestFileSystemScanner
    {
        /// <summary>
        /// {0} becomes the base directory. ** includes everything under it, and the excludes drop
        /// any bin or obj folder at any depth.
        /// </summary>
        private const string ScannerXml1 = 
            @"<fileset basedir=""{0}"">" +
            @"<includes name=""**""/>" +
            @"<excludes name=""**/bin/**""/>" +
            @"<excludes name=""**/obj/**""/>" +
            @"</fileset>";
        
		/// <summary>
		/// Same filter, but the base folder goes into the include pattern instead of a basedir
		/// attribute.
		/// </summary>
		private const string ScannerXml2 =
            @"<fileset>" +
            @"<includes name=""{0}\**""/>" +
            @"<excludes name=""**/bin/**""/>" +
            @"<excludes name=""**/obj/**""/>" +
            @"</fileset>";

        [Test]
        public void ScanFromXml1()
        {
            // If ts_psg is unset this is null, and the concatenation leaves only
            // \Core\Data\tsFileTools.
            string sandbox = Environment.GetEnvironmentVariable("ts_psg");
            FileSystemScanner scanner = new FileSystemScanner();
            scanner.Xml = string.Format( ScannerXml1,
                                         sandbox + @"\Core\Data\tsFileTools");

            FileSet fSet = new FileSet();
            scanner.Execute(ref fSet);
        }

        [Test]
        public void ScanFromXml2()
        {
            string sandbox = Environment.GetEnvironmentVariable("ts_psg");
            FileSystemScanner scanner = new FileSystemScanner();
            scanner.Xml = string.Format( ScannerXml2, 
                                         sandbox + @"\Core\Data\tsFileTools");

            FileSet fSet = new FileSet();
            scanner.Execute(ref fSet);
        }
        
        [Test]
        public void ScanDirectory()
        {
            string sandbox     = Environment.GetEnvironmentVariable("ts_psg");
            string fToolFolder = sandbox + @"\Core\Data\tsFileTools";

            FileSystemScanner scanner = new FileSystemScanner(
                new string[] { fToolFolder + @"\**\*.cs" });

            FileSet fSet = new FileSet ();
            scanner.Execute(ref fSet);
            IFileSystemNode [] files =
                fSet.Match (Match.NonVirtual);
            
            // 41 counts the nodes Match.NonVirtual selects from the .cs files found on disk, so
            // adding or removing files there changes it.
            Assert.AreEqual(41, files.Length);
        }
    }
}
