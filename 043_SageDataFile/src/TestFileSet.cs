/*
 * Builds a FileSet from a fixed list of drive, UNC and relative paths, then checks how it groups
 * volumes, tells files from directories, rejects clashes between the two, and finds nodes. The
 * path list is built once for the fixture. Setup rebuilds the FileSet before every test, so a test
 * that adds paths or transforms the set leaves nothing behind for the next one. A trailing
 * backslash marks a directory: the tests expect t:\one\two\ to give a DirectoryNode and t:\one\two
 * to give a FileNode.
 */
using System;
using System.IO;
using NUnit.Framework;

namespace Sage.Data.File {
	/// <summary>
	/// Summary description for TestFileSet.
	/// </summary>
	[TestFixture]
	public class TestFileSet {
		#region fields
		private string[] _files;
		private FileSet _fileSet;
		#endregion

		#region methods

		/// <summary>
		/// FixtureSetup
		/// </summary>
		[TestFixtureSetUp]
		public void FixtureSetup() {
			// Drive letters, UNC names and one folder name appear in mixed case, and Basic's count
			// of 6 holds only if these group without regard to case. Entries ending in a backslash
			// add directories that hold no file.
			this._files = new string[] {
										   @"c:\temp\hello.world",
										   @"c:\temp\onE\one.ext",
										   @"c:\temp\oNe\two.ext",
										   @"C:\temp\one\three.ext",
										   @"c:\temp\One\four.ext",
										   @"c:\temp\one\five.ext",
										   @"d:\",
										   @"d:\temp\one\",
										   @"d:\temp\two\",
										   @"d:\temp\three\",
										   @"D:\temp\xyz.pdq",
										   @"d:\agate\wonder\bread\into\this\deep\cave.txt",
										   @"\\machine\Share\diRectory\file1.txt",
										   @"\\Machine\share\directory\file2.txt",
										   @"x:\data\master.apm",
										   @"x:\data\pvdata\smdata\",
										   @"x:\data\pvdata\master_apm\apm.dct",
										   @"x:\data\pvdata\master_apm\apm_b1.mkd",
										   @"x:\data\pvdata\master_apm\apm_r1.mkd",
										   @"x:\data\pvdata\master_apm\AttachedFiles\one.txt",
										   @"x:\data\pvdata\master_apm\AttachedFiles\two.txt",
										   @"x:\data\pvdata\master_apm\AttachedFiles\master.abm",
										   @"x:\data\pvdata\master_apm\AttachedFiles\PvData\master_abm\abm.dct",
										   @"x:\data\pvdata\master_apm\AttachedFiles\PvData\master_abm\abm_b1.mkd",
										   @"x:\data\pvdata\master_apm\AttachedFiles\PvData\master_abm\abm_r1.mkd",
										   @"x:\data\smdata\",
										   @"y:\bin\folder\deeply\nested\xyz.pdq",
										   @"y:\bin\folder\also\deeply\nested\xyz.pdq",
										   @"relative\data\one.file",
										   @"relative\data\two.file",
										   @"relative\data\three.file",
										   @"relative\data\master.apm",
										   @"relative\data\pvdata\smdata\",
										   @"relative\data\pvdata\master_apm\apm.dct",
										   @"relative\data\pvdata\master_apm\apm_b1.mkd",
										   @"relative\data\pvdata\master_apm\apm_r1.mkd"
									   };
		}

		/// <summary>
		/// Test case setup
		/// </summary>
		[SetUp]
		public void Setup() {
			this._fileSet = new FileSet();
			foreach ( string file in this._files ) {
				this._fileSet.Add( file );
			}
		}

		/// <summary>
		/// Basic fileset tests
		/// </summary>
		[Test]
		public void Basic() {
			FileSetViewer.Dump( this._fileSet );
			// 6 is the number of distinct volumes with case ignored: c:, d:, \\machine\share, x:,
			// y:, and the empty volume shared by the relative paths.
			Assert.AreEqual( 6, this._fileSet.VolumeCount );
		}

		/// <summary>
		/// Test datafile transformation
		/// </summary>
		[Test]
		public void TransformDataFile() {
			FileSetViewer fs1 = new FileSetViewer( "Original", this._fileSet );
			DataFileTransform.Execute( this._fileSet );
			fs1.AddFileSet( "Transformed", this._fileSet );
			// The test has no assertion, so it fails only if the transform or the viewer throws.
			fs1.ShowDialog();
		}

		[Test]
		public void AddTwice() {
			string[] f = { 
							 @"relative\data\master.apm",
							 @"c:\temp\one\five.ext",
							 @"d:\temp\one\"
						 };

			// Setup has already added all three paths, and there is no assertion, so the test
			// passes as long as AddRange accepts the duplicates without throwing.
			this._fileSet.AddRange( f );
		}

		/// <summary>
		/// Add directory over an existing file
		/// </summary>
		[Test]
		public void AddDirOverFile() {
			IFileSystemNode n = this._fileSet.Add( @"t:\one\two" );
			Assert.IsTrue( n is FileNode );

			try {
				this._fileSet.Add( @"t:\one\two\" );
				Assert.Fail( "Successfully added directory over existing file." );
			} catch ( ArgumentException ) {
				// Successful
			}
		}

		/// <summary>
		/// Add virtual directory over an existing file
		/// </summary>
		[Test]
		public void AddVirtualDirOverFile() {
			IFileSystemNode n = this._fileSet.Add( @"t:\one\two" );
			Assert.IsTrue( n is FileNode );

			try {
				// The file two would have to become a directory to hold bad, so this Add is also
				// expected to throw ArgumentException.
				this._fileSet.Add( @"t:\one\two\bad" );
				Assert.Fail( "Successfully added directory over existing file." );
			} catch ( ArgumentException ) {
				// Successful
			}
		}

		/// <summary>
		/// Add file over an existing directory
		/// </summary>
		[Test]
		public void AddFileOverDir() {
			IFileSystemNode n = this._fileSet.Add( @"t:\one\two\" );
			Assert.IsTrue( n is DirectoryNode );

			try {
				this._fileSet.Add( @"t:\one\two" );
				Assert.Fail( "Successfully added file over existing directory." );
			} catch ( ArgumentException ) {
				// Successful
			}
		}

		/// <summary>
		/// Make sure directory node is non-virtual after being virtual
		/// </summary>
		
		[Test]
		public void EnsureDirNonVirtual() {
			this._fileSet.Add(@"t:\one\two\three.txt");
			// The earlier Add creates t:\one\two\ only as the parent of three.txt. Adding it
			// explicitly must return that node with the VIRTUAL flag cleared.
			IFileSystemNode n = this._fileSet.Add(@"t:\one\two\");
			Assert.IsFalse(n.FlagAttribute("VIRTUAL"));
		}
		
		/// <summary>
		/// Intersect multiple IFileContexts
		/// </summary>
		[Test]
		public void ContextIntersect() {
			IFileSystemNode[] matches = ReflectionNodes.Find(this._fileSet);
			// The expected 5 depends on the paths in _files, so editing that list can change this
			// count.
			Assert.AreEqual(5, matches.Length);
		}

		/// <summary>
		/// Find a DirectoryNode and a FileNode by name
		/// </summary>
		[Test]
		public void Find() {
			// Locate directory node and restart search from that point
			IFileSystemNode node = this._fileSet.Find( @"x:\data\pvdata\master_apm\" );
			Assert.IsNotNull( node );
			Assert.IsTrue( node is DirectoryNode );
			
			// The name passed is the full absolute path, not one relative to node, and the file
			// lies several levels below it.
			IFileSystemNode node2 = ( ( DirectoryNode )node ).Find( new FileSystemName( @"x:\data\pvdata\master_apm\AttachedFiles\PvData\master_abm\abm_r1.mkd" ) );
			Assert.IsNotNull( node2 );
			Assert.IsTrue( node2 is FileNode );

			// A missing name under an existing directory gives null rather than an exception.
			IFileSystemNode node3 = this._fileSet.Find( @"d:\temp\one\notfound" );
			Assert.IsNull( node3 );
		}
		#endregion
	}
}
