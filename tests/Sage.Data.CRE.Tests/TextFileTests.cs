/*
 * Each test writes one text table into a fresh temporary folder, registers it with a
 * TextFileCursorFactory and reads it back through the cursor the factory hands out. Open is the
 * shared path from file contents to cursor. SetUp creates the folder before each test and TearDown
 * deletes it, with everything in it, afterwards.
 */
using System;
using System.IO;
using NUnit.Framework;

namespace Sage.Data.CRE.Transactional
{
	/// <summary>
	/// The text-file tables TS.APL, TS.NAM and TS.DST through TextFileCursorFactory and
	/// TextFileCursor, on files written in a folder made for each test.
	/// </summary>
	[TestFixture]
	public class TextFileTests
	{
		private string _root;

		[SetUp]
		public void Make()
		{
			// A GUID in the folder name gives every test its own folder, so no test sees files
			// another test left behind.
			_root = Path.Combine(Path.GetTempPath(), "TextFileTests-" + Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(_root);
		}

		[TearDown]
		public void Remove()
		{
			Directory.Delete(_root, true);
		}

		private IDataCursor Open(ITextFile file, string text)
		{
			System.IO.File.WriteAllText(file.Path, text);
			TextFileCursorFactory factory = new TextFileCursorFactory(null);
			factory.Add(file);
			// The factory returns no cursor when asked for the "FILE_SCANNER" kind, even for a
			// table it holds; only the "TEXT_FILE" kind below yields one.
			Assert.IsNull(factory.CursorFactory(file.TableName, "FILE_SCANNER", CursorMode.ReadOnly, true));
			// The table name is lower-cased here, so the lookup has to match names regardless of
			// case.
			return factory.CursorFactory(file.TableName.ToLower(), "TEXT_FILE", CursorMode.ReadOnly, true);
		}

		[Test]
		public void ApplicationNamesJoinWordsAndKeywordsSetFlags()
		{
			// The blank line gives no record, so RecordCount is 2. On the AP line, the keywords
			// no_show and USE_RLS are taken out. The words left, separated by a tab and double
			// spaces, join with single spaces into "Accounts Payable", and the two keywords turn
			// SHOW off and USING_RLS on.
			IDataCursor apl = Open(new AplFile("APL_TS_APPLICATIONS", Path.Combine(_root, "TS.APL")),
				"GL General Ledger BATCH_TOTALS updates\n\nAP  Accounts\tno_show Payable USE_RLS\n");
			Assert.AreEqual(2, apl.RecordCount);
			apl.RecordBuffer["APPL_ABBR"] = "AP";
			Assert.IsTrue(apl.FetchEQ());
			Assert.AreEqual("Accounts Payable", apl.RecordBuffer["APPL_NAME"]);
			Assert.AreEqual(new object[] { false, false, false, true, true, false },
				new object[] { apl.RecordBuffer["SHOW"], apl.RecordBuffer["BATCH_TOTALS"], apl.RecordBuffer["UPDATES"],
					apl.RecordBuffer["EIS"], apl.RecordBuffer["USING_RLS"], apl.RecordBuffer["IN_PARTIAL_WSI"] });
		}

		[Test]
		public void FileTypesAreSavedBackWhenARowChanges()
		{
			string path = Path.Combine(_root, "TS.NAM");
			IDataCursor nam = Open(new NamFile("NAM_TS_FILE_TYPES", path), "GLG Ledger NO_DCT Main Old\nCTL Control global\n");
			nam.RecordBuffer["FILE_TYPE"] = "CTL";
			Assert.IsTrue(nam.FetchEQ());
			Assert.AreEqual(new object[] { true, true, 0 },
				new object[] { nam.RecordBuffer["PRENAMED_ONLY"], nam.RecordBuffer["EXT_DISALLOW_DIR_CHANGE"], nam.RecordBuffer["NUM_NAMES"] });
			nam.RecordBuffer["DESCRIPTION"] = "Controls";
			((IDataChange)nam).Update();
			// Update rewrites every line of the file, not only the CTL row. The keywords come
			// after the words of the description, in upper case, and the two true flags of the CTL
			// row are written as PRENAMED and EXT_DISALLOW_DIRECTORY.
			Assert.AreEqual(new string[] { "GLG Ledger Main Old NO_DCT", "CTL Controls GLOBAL PRENAMED EXT_DISALLOW_DIRECTORY" },
				System.IO.File.ReadAllLines(path));
		}

		[Test]
		public void InterfaceLinesThatDoNotMatchAreSkipped()
		{
			// The first line has lower-case letters and trailing spaces and still gives a row. The
			// second line differs in its fifth field, is skipped, and so FetchNext finds nothing
			// after the first row.
			IDataCursor dst = Open(new DstFile("DST_TS_INTERFACES", Path.Combine(_root, "TS.DST")),
				"AP Y n Y m Y GL General Ledger  \r\nAP Y N Y X Y JC Job Cost\r\n");
			object[] row = new object[8];
			Assert.IsTrue(dst.FetchFirst());
			// GetValues fills the eight-slot array in column order, which the expected array below
			// follows.
			dst.RecordBuffer.GetValues(row);
			Assert.AreEqual(new object[] { "AP", "GL", "General Ledger", true, false, true, 2, true }, row);
			Assert.IsFalse(dst.FetchNext());
		}
	}
}
