using System;
using System.IO;

using NUnit.Framework;

namespace LandaTec.CompressionPlus {
	/// <summary>
	/// Test fixture
	/// </summary>
	[TestFixture]
	public class TestCP5 {
		#region fields
		private string _data;
		private string _fn;
		#endregion

		#region methods
		/// <summary>
		/// Fixture setup
		/// </summary>
		[TestFixtureSetUp]
		public void FixtureSetup() {
			// TS_SANDBOX must be set to a folder holding a Data subfolder with FileToolTest.tsZip;
			// if it is unset, Path.Combine throws on the null and every test here fails in setup.
			string sbox = Environment.GetEnvironmentVariable("TS_SANDBOX");
			_data = Path.Combine(sbox, "Data");
			_fn = Path.Combine(_data, "FileToolTest.tsZip");
		}

		/// <summary>
		/// Nested Usage
		/// </summary>
		[Test]
		public void NestedUsage() {
			// Open two ZipArchives with same handle
			using (CP5 cp = new CP5()) {
				using (CP5.Zip arc = cp.ZipOpen(this._fn)) {
					CP5.ArchiveType type = arc.Identify();
					Assert.AreEqual(CP5.ArchiveType.ArchiveZip, type);
				}
				// Open with separate handle
				using (CP5 cp2 = new CP5()) {
					using (CP5.Zip arc2 = cp2.ZipOpen(this._fn)) {
						CP5.ArchiveType type = arc2.Identify();
						Assert.AreEqual(CP5.ArchiveType.ArchiveZip, type);
					}
				}
				// Reopening through the first handle after a second handle was created and
				// disposed checks that disposing one CP5 leaves another usable.
				using (CP5.Zip arc = cp.ZipOpen(_fn)) {
					CP5.ArchiveType type = arc.Identify();
					Assert.AreEqual(CP5.ArchiveType.ArchiveZip, type);
				}
			}
		}


		/// <summary>
		/// Identify a Zip file
		/// </summary>
		[Test]
		public void IdentifyFile() {
			using (CP5 cp = new CP5()) {
				using (CP5.Zip arc = cp.ZipOpen(this._fn)) {
					CP5.ArchiveType type = arc.Identify();
					Assert.AreEqual(CP5.ArchiveType.ArchiveZip, type);
				}
			}
		}

		/// <summary>
		/// Enumerate zip file
		/// </summary>
		[Test]
		public void EnumerateFile() {
			using (CP5 cp5 = new CP5()) {
				// Constructing CP5.Zip directly should be equivalent to cp.ZipOpen; enumeration
				// only requires that every entry has a non-null Name.
				using (CP5.Zip arc = new CP5.Zip(cp5, this._fn)) {
					foreach (CP5.ZipEntry item in arc) {
						Assert.IsNotNull(item.Name);
					}
				}
			}
		}

		/// <summary>
		/// Read comment
		/// </summary>
		[Test]
		public void ReadComment() {
			using (CP5 cp5 = new CP5()) {
				using (CP5.Zip arc = new CP5.Zip(cp5, this._fn)) {
					// Two independent handles on the same file must report the same comment, so
					// the comment is read from the file and not cached per handle.
					using (CP5 cp52 = new CP5()) {
						using (CP5.Zip arc2 = new CP5.Zip(cp52, this._fn)) {
							Assert.AreEqual(arc.Comment, arc2.Comment);
						}
					}
				}
			}
		}

		/// <summary>
		/// Update comment using our data file. Restores after completion.
		/// </summary>
		[Test]
		public void UpdateComment() {
			const string newComment = "This is a test of the zip comments.";
			string oldComment, comment;

			using (CP5 cp5 = new CP5()) {
				// Each using block closes the archive before the next one opens, so the read below
				// sees what was written on dispose.
				using (CP5.Zip arc = new CP5.Zip(cp5, this._fn, CP5.OpenMode.OpenReadWrite)) {
					// Remember the original
					oldComment = arc.Comment;

					// Change
					arc.Comment = newComment;
				}

				using (CP5.Zip arc = new CP5.Zip(cp5, this._fn)) {
					// Verify what we wrote
					comment = arc.Comment;
				}

				// The original comment is restored before the assert, so a failed check cannot
				// leave the shared data file modified.
				using (CP5.Zip arc = new CP5.Zip(cp5, this._fn, CP5.OpenMode.OpenReadWrite)) {
					// Make sure we don't disturb our original file
					arc.Comment = oldComment;
				}

				Assert.AreEqual(newComment, comment);
			}
		}

		/// <summary>
		/// Create a ZIP; we let CP5 do all the work; nothing here
		/// </summary>
		[Test]
		public void CreateZip() {
			// The working directory is process-wide; it is saved here and restored in finally so
			// later tests are not affected.
			string wd = Environment.CurrentDirectory;
			string zipFile = Path.Combine(
				_data,
				"CreateZipTest.zip");

			try {
				// Set the working directory to our data folder to ensure any
				// relative paths used are relative to that folder.
				Environment.CurrentDirectory = _data;

				using (CP5 cp5 = new CP5()) {
					using (CP5.Zip arc = new CP5.Zip(cp5, zipFile, CP5.OpenMode.OpenCreate)) {
						// Add all the files whose extension starts with an 'a' or 'b'
						// in the construction sample data folder.
						string[] pats = new String[] {
														 @"Construction Sample Data\*.a*",
														 @"Construction Sample Data\*.b*"
													 };

						// The option string is passed to CP5 as is; the patterns are relative, so
						// they resolve against the data folder set above.
						arc.Add(pats, null, "-a -a+ -n -.LR");
					}
				}
				Assert.IsTrue(File.Exists(zipFile));
			} finally {
				// Reset the working directory
				Environment.CurrentDirectory = wd;
				// The created zip is always deleted, so a stale archive never makes the next run's
				// existence check pass.
				File.Delete(zipFile);
			}
		}
		#endregion
	}
}
