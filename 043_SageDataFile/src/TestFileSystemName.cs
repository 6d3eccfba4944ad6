/*
 * Checks how FileSystemName splits a path into volume, directory, base name and extension, and how
 * setting one part changes the rest. The static constructor builds each expected part once and
 * joins the parts into the full input paths. SetUp makes new objects before every test, so the
 * mutation tests can change a_fn without affecting other tests. The cases cover a drive path,
 * alternate separators, an empty string, a directory only, UNC shares, roots, relative paths and a
 * bare file name.
 */
using System;
using System.IO;
using NUnit.Framework;

namespace Sage.Data.File
{
	/// <summary>
	/// Summary description for TextFileSystemName.
	/// </summary>
	[TestFixture]
	public class TestFileSystemName
	{
		#region fields
		private static string[] a_dirs;
		private static string a_dir;
		private static string a_vol;
		private static string a_base;
		private static string a_ext;
		private static string a_path;
		private static string a_baseext;
		private static string a_full;

		private static string a1_vol;
		private static string a1_dir;
		private static string a1_base;
		private static string a1_ext;
		private static string a1_path;
		private static string a1_baseext;

		private static string d_full;
		private static string e_vol;
		private static string e_full;

		private string b_full;

		private FileSystemName a_fn;
		private FileSystemName b_fn;
		private FileSystemName c_fn;
		private FileSystemName d_fn;
		private FileSystemName e_fn;
		#endregion

		static TestFileSystemName()
		{
			// Directories is expected to list the root \ first and then each folder. So a_dirs
			// holds four entries, while a_dir is built from the last three only.
			a_dirs = new string[] { @"\", "this", "is", "a" };
			a_dir = @"\" + a_dirs[1] + @"\" + a_dirs[2] + @"\" + a_dirs[3] + @"\";
			a_vol = "c:";
			a_base = "test";
			a_ext = ".ext";
			a_path = a_vol + a_dir;
			a_baseext = a_base + a_ext;
			a_full = a_path + a_baseext;

			a1_vol = "d:";
			a1_dir = @"\a new\directory\";
			a1_base = "a new base";
			a1_ext = ".txt";
			a1_path = a1_vol + a1_dir;
			a1_baseext = a1_base + a1_ext;

			// d_full is c:\this\is\a\ with a trailing separator, so the parse is expected to give
			// no base name or extension.
			d_full = a_vol + a_dir;
			e_vol = @"\\computer\share";
			// e_full is \\computer\share\this\is\a\test.ext, and the whole \\computer\share part
			// is expected as the volume.
			e_full = e_vol + a_dir + a_base + a_ext;
		}

		[SetUp]
		public void SetUp()
		{
			/*
			 * a:  initial value
			 * b:  a_fn with altenate directory separator chars
			 * c:  as empty string.
			 * d:  large directory with no filename
			 */
			a_fn = new FileSystemName( a_full );

			// Where the primary separator is a backslash and the alternate is a slash, b_full is
			// c:/this/is/a/test.ext. B_Full expects FullName to turn it back into a_full.
			b_full = a_full.Replace( Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar );
			b_fn = new FileSystemName( b_full );

			c_fn = new FileSystemName( System.String.Empty );

			d_fn = new FileSystemName( d_full );

			e_fn = new FileSystemName( e_full );
		}

		#region File: "c:\this\is\a\test.ext"
		[Test]
		public void A_Vol() {
			Assert.AreEqual(a_vol, this.a_fn.Volume);
		}
		
		[Test]
		public void A_Dir() {
			Assert.AreEqual(a_dir, this.a_fn.Directory);
		}
		
		[Test]
		public void A_Base() {
			Assert.AreEqual(a_base, this.a_fn.Basename);
		}
		
		[Test]
		public void A_Ext() {
			Assert.AreEqual(a_ext, this.a_fn.Extension);
		}

		[Test]
		public void A_Path() {
			Assert.AreEqual(a_path, this.a_fn.Path);
		}
		
		[Test]
		public void A_BaseExt() {
			Assert.AreEqual(a_baseext, this.a_fn.BasenameExt);
		}

		[Test]
		public void A_Dirs() {
			string[] d = this.a_fn.Directories;

			Assert.AreEqual(a_dirs.Length, d.Length);

			for ( int i = 0; i < d.Length; i++ ) {
				Assert.AreEqual( a_dirs[i], d[i] );
			}
		}
		
		#endregion

		#region File: "c:/this/is/a/test.ext"
		[Test]
		public void B_Full() {
			// These two checks confirm that Replace removed every primary separator and left
			// alternate ones, so the FullName comparison below tests the conversion.
			Assert.AreEqual(-1, this.b_full.IndexOfAny(new char[] { Path.DirectorySeparatorChar }));
			Assert.IsTrue((this.b_full.IndexOfAny(new char[] { Path.AltDirectorySeparatorChar }) > 0));
			Assert.AreEqual(this.b_fn.FullName, a_full);
		}

		[Test]
		public void B_Dirs() {
			string[] d = this.b_fn.Directories;

			Assert.AreEqual(a_dirs.Length, d.Length);

			for ( int i = 0; i < d.Length; i++ ) {
				Assert.AreEqual( a_dirs[i], d[i] );
			}
		}
		#endregion

		#region File: string.Empty
		[Test]
		public void C() {
			Assert.AreEqual(string.Empty, c_fn.FullName);
		}
		#endregion

		#region File a_fn: "c:\this\is\a\test.ext" - test mutation
		[Test]
		public void A1_Vol() {
			// Each A1 test sets one part and then checks that the other parts keep their parsed
			// values.
			this.a_fn.Volume = a1_vol;
			Assert.AreEqual(a1_vol, this.a_fn.Volume);
			Assert.AreEqual(a_dir,  this.a_fn.Directory);
			Assert.AreEqual(a_base, this.a_fn.Basename);
			Assert.AreEqual(a_ext,  this.a_fn.Extension);
		}

		[Test]
		public void A1_Dir() {
			this.a_fn.Directory = a1_dir;
			Assert.AreEqual(a1_dir,  this.a_fn.Directory);
			Assert.AreEqual(a_vol,  this.a_fn.Volume);
			Assert.AreEqual(a_base, this.a_fn.Basename);
			Assert.AreEqual(a_ext,  this.a_fn.Extension);
		}

		[Test]
		public void A1_Dirs() {
			// A1_Dir first sets the directory to \a new\directory\. Assigning a_dirs afterwards
			// must then rebuild \this\is\a\ from the array, root entry included.
			A1_Dir();

			this.a_fn.Directories = a_dirs;
			Assert.AreEqual(a_vol,  this.a_fn.Volume);
			Assert.AreEqual(a_dir,  this.a_fn.Directory);
			Assert.AreEqual(a_base, this.a_fn.Basename);
			Assert.AreEqual(a_ext,  this.a_fn.Extension);
		}

		[Test]
		public void A1_Base() {
			this.a_fn.Basename = a1_base;
			Assert.AreEqual(a1_base, this.a_fn.Basename);
			Assert.AreEqual(a_vol,   this.a_fn.Volume);
			Assert.AreEqual(a_dir,   this.a_fn.Directory);
			Assert.AreEqual(a_ext,   this.a_fn.Extension);
		}

		[Test]
		public void A1_Ext() {
			this.a_fn.Extension = a1_ext;
			Assert.AreEqual(a1_ext, this.a_fn.Extension);
			Assert.AreEqual(a_vol,  this.a_fn.Volume);
			Assert.AreEqual(a_dir,  this.a_fn.Directory);
			Assert.AreEqual(a_base, this.a_fn.Basename);
		}


		[Test]
		public void A1_Path() {
			// Path covers volume and directory together: setting d:\a new\directory\ changes both,
			// while BasenameExt stays test.ext.
			this.a_fn.Path = a1_path;
			Assert.AreEqual(a1_path, this.a_fn.Path);
			Assert.AreEqual(a_baseext, this.a_fn.BasenameExt);
		}

		[Test]
		public void A1_BaseExt() {
			this.a_fn.BasenameExt = a1_baseext;
			Assert.AreEqual(a1_baseext, this.a_fn.BasenameExt);
			Assert.AreEqual(a_path, this.a_fn.Path);
		}

		#endregion

		#region File: "c:\this\is\a"

		[Test]
		public void D() {
			Assert.AreEqual(a_vol, d_fn.Volume);
			Assert.AreEqual(a_dir, d_fn.Directory);
			Assert.AreEqual(string.Empty, d_fn.BasenameExt);
		}

		#endregion

		#region File "\\computer\share\this\is\a\test.ext"

		[Test]
		public void E_Vol() {
			Assert.AreEqual(e_vol, e_fn.Volume);
			Assert.AreEqual(a_dir, e_fn.Directory);
		}

		#endregion

		[Test]
		public void Root() {
			FileSystemName n1 = new FileSystemName( @"c:\" );
			Assert.AreEqual( @"c:", n1.Volume );
			Assert.AreEqual( @"\", n1.Directory );
			Assert.AreEqual( string.Empty, n1.BasenameExt );

			FileSystemName n2 = new FileSystemName(@"C:\Tmp\");
			// Setting Directory to the root alone leaves a single entry in Directories, the \
			// itself.
			n2.Directory = @"\";
			Assert.AreEqual( @"C:", n2.Volume );
			Assert.AreEqual( @"\", n2.Directory );
			Assert.AreEqual( string.Empty, n2.BasenameExt );
			Assert.AreEqual( 1, n2.Directories.Length );

			FileSystemName n3 = new FileSystemName(@"C:");
			n3.Basename = @"test";
			// A bare volume has no directory, yet FullName is expected to put a separator between
			// C: and the base name.
			Assert.AreEqual( @"C:\test", n3.FullName );
		}

		[Test]
		public void Relative() {
			FileSystemName n1 = new FileSystemName( @"RelativePath\File.txt" );
			Assert.IsTrue( n1.IsRelative );
			Assert.AreEqual( string.Empty, n1.Volume );
			Assert.AreEqual( @"RelativePath\", n1.Directory );
			Assert.AreEqual( @"File.txt", n1.BasenameExt );

			FileSystemName n2 = new FileSystemName( n1.FullName );
			n2.Directory = @"New\Relative\Path";
			// The directory was set without a trailing separator, and FullName is expected to add
			// one before the file name.
			Assert.AreEqual( @"New\Relative\Path\File.txt", n2.FullName );
			Assert.IsTrue( n2.IsRelative );

			n2.Extension = @".toast";
			Assert.AreEqual( @"New\Relative\Path\File.toast", n2.FullName );
		}

		[Test]
		public void UNC() {
			FileSystemName fnFullMachine1 = new FileSystemName( @"\\machine\share" );
			Assert.IsTrue(fnFullMachine1.IsVolume);

			FileSystemName fnFullMachine2 = new FileSystemName( @"\\mAchine\Share\dir\file.ext" );
			// Compare is expected to ignore case, because the machine and share names here differ
			// only in case.
			Assert.IsTrue(FileSystemName.Compare(fnFullMachine1.Volume, fnFullMachine2.Volume));
			Assert.AreEqual(@"\dir\", fnFullMachine2.Directory);

			FileSystemName fnRelative = new FileSystemName(@"RelativePath\file.ext");
			Assert.IsTrue(fnRelative.IsRelative);

			fnRelative.Volume = @"\\machine\share";
			Assert.IsTrue(fnRelative.IsAbsolute);

			// Giving a relative name a UNC volume makes it absolute. FullName then joins the share
			// and the old relative directory with a single separator.
			Assert.AreEqual(@"\\machine\share\RelativePath\file.ext", fnRelative.FullName);
		}

		[Test]
		public void FileOnly()
		{
			FileSystemName fn = new FileSystemName( @"file.ext" );
			// With no volume or directory, the whole input is the file name, split at the dot into
			// file and .ext.
			Assert.AreEqual( "file", fn.Basename );
			Assert.AreEqual( ".ext", fn.Extension );
		}
	}
}
