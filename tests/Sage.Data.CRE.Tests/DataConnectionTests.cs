using System;
using System.IO;
using NUnit.Framework;

namespace Sage.Data.CRE.Transactional
{
	/// <summary>
	/// A folder connection made by ConnectionFactory over the stand-in store: a data file created
	/// from a dictionary through the connection, then served as its dictionary tables and a
	/// record-type table that takes an insert.
	/// </summary>
	[TestFixture]
	public class DataConnectionTests
	{
		private string _root;

		[SetUp]
		public void Make()
		{
			_root = Path.Combine(Path.GetTempPath(), "DataConnectionTests-" + Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(_root);
		}

		[TearDown]
		public void Remove()
		{
			Directory.Delete(_root, true);
		}

		private static FieldDef Field(int id, string name, string type)
		{
			FieldDef f = new FieldDef();
			f.FileId = 1;
			f.FieldId = id;
			f.FieldName = name;
			f.FieldType = type;
			f.Bytes = 2;
			f.NumericSigned = true;
			return f;
		}

		private string Dictionary()
		{
			string path = Path.Combine(Path.GetTempPath(), Path.GetFileName(_root) + ".dct");
			FileDef fd = new FileDef();
			fd.FileID = 1;
			fd.FileDescription = "Control";
			fd.NumRecords = 1;
			fd.NumFields = 3;
			RecordDef rd = new RecordDef();
			rd.FileID = 1;
			rd.RecordID = 1;
			rd.RecordDescription = "Sections";
			rd.StartField = 1;
			rd.NumFields = 3;
			rd.NumKeyFields = 2;
			DataFolder df = new DataFolder(_root, CursorMode.Compatible, "", "");
			XioDictionaryFile dct = new XioDictionaryFile(df);
			dct.Create(path, CursorMode.ReadWrite, fd, rd, Field(1, "FLDCODE", "X_NUMERIC"), Field(2, "SECTION", "X_NUMERIC"), Field(3, "CNDESC", "X_ALPHA"));
			dct.Close();
			df.Close();
			return path;
		}

		[Test]
		public void CreatedFileIsServedAsDictionaryAndRecordTables()
		{
			string dictionary = Dictionary();
			IDataConnection con = ConnectionFactory.CreateConnection("Estimating Database");
			con.DatabaseQualifier = _root;
			con.Open();
			try
			{
				con.CreateFile("TS.CTL", dictionary, 0);
				using (IDataCursor sections = con.CreateCursor("ctl_ts_sections", CursorMode.ReadWrite, true))
				{
					sections.RecordBuffer.Clear();
					sections.RecordBuffer["FLDCODE"] = (short)7;
					sections.RecordBuffer["SECTION"] = (short)1;
					sections.RecordBuffer["CNDESC"] = "Phase";
					((IDataChange)sections).Insert();
					sections.RecordBuffer.Clear();
					Assert.IsTrue(sections.FetchFirst());
					Assert.AreEqual("Phase", sections.RecordBuffer["CNDESC"]);
				}
				using (IDataCursor fields = con.CreateCursor("DATA_DCT_FIELD_DEFS"))
				{
					Assert.IsTrue(fields.FetchLast());
					Assert.AreEqual(new object[] { 1, 3, "CNDESC" },
						new object[] { fields.RecordBuffer["FILE_ID"], fields.RecordBuffer["FIELD_ID"], fields.RecordBuffer["FIELD_NAME"] });
				}
				IDataCursor tables = con.Schema.Tables();
				tables.RecordBuffer["TABLE_NAME"] = "CTL_TS_SECTIONS";
				Assert.IsTrue(tables.FetchEQ());
			}
			finally
			{
				con.Close();
				File.Delete(dictionary);
			}
		}
	}
}
