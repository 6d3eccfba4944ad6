/*
 * Every test starts from a customer file built in SetUp. SetUp writes the dictionary CUS.dct, with
 * one record of three fields and alternate key 1 on NAME, then creates MAIN.CUS from it with file
 * code 7 and inserts three customers out of key order. The tests navigate through one
 * IVirtualRecord: its field buffer is the search key for FetchEQ and FetchGE, and each fetch
 * overwrites it with the row found. Key 0 orders by CUSTNO and key 1 by NAME. TearDown closes the
 * data file, then the folder, then deletes the directory.
 */
using System;
using System.IO;
using NUnit.Framework;
using Sage.Data.CRE.Transactional;

namespace Sage.Data.CRE.Transactional.Tests
{
	/// <summary>
	/// A customer file made through the record layer: CUSTNO (key), NAME (alternate key 1) and
	/// BALANCE.
	/// </summary>
	[TestFixture]
	public class RecordNavigationTests
	{
		private string _dir;
		private DataFolder _folder;
		private XioDataFile _file;
		private IVirtualRecord _rec;

		private static FieldDef Field(int id, string name, string type, int decimals)
		{
			// Every field is 4 bytes, signed and in file 1; only BALANCE passes decimal places
			// other than 0.
			return new FieldDef { FileId = 1, FieldId = id, FieldName = name, FieldType = type, NumericDecimalPlaces = decimals, NumericSigned = true, Bytes = 4 };
		}

		[SetUp]
		public void SetUp()
		{
			_dir = Path.Combine(Path.GetTempPath(), "tsdb-" + Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(_dir);
			_folder = new DataFolder(_dir, CursorMode.Compatible, "", "");
			XioDictionaryFile dct = new XioDictionaryFile(_folder);
			// The counts in FileDef and RecordDef agree with the defs that follow: one record, one
			// alternate key and three fields. KeyDef 1 takes field 2, NAME, as its only field.
			dct.Create(Path.Combine(_dir, "CUS.dct"), CursorMode.ReadWrite,
				new FileDef { FileID = 1, FileDescription = "Customers", NumRecords = 1, NumAltKeys = 1, NumFields = 3 },
				new RecordDef { FileID = 1, RecordID = 1, RecordDescription = "Customer", StartField = 1, NumFields = 3, NumKeyFields = 1 },
				new KeyDef { FileID = 1, KeyID = 1, KeyDescription = "ByName", RecordNum = 1, NumFields = 1, FieldNum1 = 2 },
				Field(1, "CUSTNO", "X_ALPHA", 0), Field(2, "NAME", "X_ALPHA", 0), Field(3, "BALANCE", "X_NUMERIC", 2));
			dct.Close();
			_file = new XioDataFile(_folder);
			// The data file names its dictionary "CUS.dct" and gets file code 7, which the first
			// test reads back from the dictionary.
			_file.Create(Path.Combine(_dir, "MAIN.CUS"), "CUS.dct", 0, 7, 0, CursorMode.New);
			_rec = _file.Data.GetRecord(1);
			// Inserting C20, C10, C30 out of order lets the fetches prove that records come back
			// sorted by key.
			Add("C20", "Baker", 5.5);
			Add("C10", "Young", 1.25);
			Add("C30", "Adams", 0);
		}

		[TearDown]
		public void TearDown()
		{
			_file.Close();
			_folder.Close();
			Directory.Delete(_dir, true);
		}

		private void Add(string no, string name, double balance)
		{
			// Clear empties the shared buffer, so nothing from the previous insert is carried into
			// this record.
			_rec.Clear();
			_rec.PutField(1, no);
			_rec.PutField(2, name);
			_rec.PutField(3, balance);
			_rec.Insert();
		}

		[Test]
		public void RecordsAreNavigatedInsertedUpdatedAndDeletedByKey()
		{
			// Creating MAIN.CUS places a copy of the dictionary in PVData/MAIN_CUS next to it.
			Assert.That(File.Exists(Path.Combine(_dir, "PVData", "MAIN_CUS", "CUS.dct")));
			Assert.That(_file.Dictionary.GetFileDef().FileCode, Is.EqualTo(7));
			Assert.That(_rec.FetchFirst(0, false) && (string)_rec.GetField(1) == "C10");
			Assert.That(_rec.FetchNext(0, false) && (string)_rec.GetField(1) == "C20");
			Assert.That((double)_rec.GetField(3), Is.EqualTo(5.5));
			Assert.That(_rec.FetchLast(0, false) && (string)_rec.GetField(1) == "C30");

			_rec.PutField(1, "C25");
			// No record has C25, so FetchGE lands on the next larger key, C30.
			Assert.That(_rec.FetchGE(0, false) && (string)_rec.GetField(1) == "C30");
			_rec.PutField(1, "C10");
			Assert.That(_rec.FetchEQ(0, false) && (string)_rec.GetField(2) == "Young");

			_rec.PutField(3, 9.0);
			// Update writes the record fetched last, C10, with the new balance; fetching C10 again
			// proves the change was stored.
			_rec.Update();
			_rec.PutField(1, "C10");
			Assert.That(_rec.FetchEQ(0, false) && (double)_rec.GetField(3) == 9.0);

			// After the delete two records remain, and FetchNext continues from the deleted C10 to
			// C20.
			_rec.Delete();
			Assert.That(_rec.NumRecords, Is.EqualTo(2));
			Assert.That(_rec.FetchNext(0, false) && (string)_rec.GetField(1) == "C20");
		}

		[Test]
		public void AlternateKeyOrdersByItsFieldsAndServesOnlyWhileActive()
		{
			// Key 1 orders by NAME, so Adams (C30) comes first and Baker second, unlike key 0.
			Assert.That(_rec.FetchFirst(1, false) && (string)_rec.GetField(2) == "Adams");
			Assert.That(_rec.FetchNext(1, false) && (string)_rec.GetField(2) == "Baker");

			// ActivateKey with false returns 0 and leaves key 1 inactive; any fetch through that
			// key then throws TSMarshalDataException.
			Assert.That(_file.ActivateKey(1, false), Is.EqualTo(0));
			bool active;
			_file.IsKeyActive(1, out active);
			Assert.That(active, Is.False);
			Assert.Throws<TSMarshalDataException>(() => _rec.FetchFirst(1, false));
		}

		[Test]
		public void MissingKeyAndEndOfFileGiveFalse()
		{
			_rec.PutField(1, "C99");
			// C99 is above every key, so FetchEQ and FetchGT return false instead of throwing, as
			// FetchNext does past the last record.
			Assert.That(_rec.FetchEQ(0, false), Is.False);
			Assert.That(_rec.FetchGT(0, false), Is.False);
			_rec.FetchLast(0, false);
			Assert.That(_rec.FetchNext(0, false), Is.False);
		}

		[Test]
		public void HeaderFilterJudgesTheHeaderJustRead()
		{
			XioDictionaryFile dct = new XioDictionaryFile(_folder);
			// This dictionary describes a file with one header and no records, so the file holds a
			// single settings row.
			dct.Create(Path.Combine(_dir, "SET.dct"), CursorMode.ReadWrite,
				new FileDef { FileID = 2, FileDescription = "Settings", NumHeaders = 1, NumFields = 1 },
				new HeadDef { FileID = 2, HeaderID = 1, HeaderDescription = "Settings", StartField = 1, NumFields = 1 },
				new FieldDef { FileId = 2, FieldId = 1, FieldName = "NEXTNO", FieldType = "X_ALPHA", Bytes = 4 });
			dct.Close();
			XioDataFile xio = new XioDataFile(_folder);
			xio.Create(Path.Combine(_dir, "MAIN.SET"), "SET.dct", 0, 8, 0, CursorMode.New);
			TsioDataFile tsio = new TsioDataFile(_folder);
			// The same MAIN.SET file is opened a second time through TsioDataFile, so the loop
			// checks both header kinds on one stored row.
			tsio.Open(Path.Combine(_dir, "MAIN.SET"), CursorMode.ReadWrite);
			try
			{
				xio.Data.GetHeader(1).PutField(1, "C40");
				xio.Data.GetHeader(1).Update();
				ValueFilter saved = new ValueFilter();
				saved._fieldNumber = 1;
				saved._value = "C40";
				// Both headers see "C40", which was written through xio before the loop.
				foreach (IVirtualHeader header in new IVirtualHeader[] { xio.Data.GetHeader(1), tsio.Data.GetHeader(1) })
				{
					// An edit not yet written is dropped by the fetch; the filter sees the stored header.
					header.PutField(1, "C41");
					header.SetFilter(new System.Collections.ArrayList { saved }, false);
					// The filter matches the stored "C40", so FetchCurrent succeeds, where a match
					// against the pending "C41" would fail.
					Assert.IsTrue(header.FetchCurrent(false), header.GetType().Name);
					Assert.AreEqual("C40", header.GetField(1));
				}
			}
			finally
			{
				tsio.Close();
				xio.Close();
			}
		}

		[Test]
		public void DuplicatePrimaryKeyIsRefused()
		{
			TSMarshalDataException e = Assert.Throws<TSMarshalDataException>(() => Add("C10", "Other", 0));
			// The status code tells a duplicate CUSTNO apart from other failures; C10 was inserted
			// in SetUp.
			Assert.That(e.GetStatusCode(), Is.EqualTo(tsdb.Engine.DUPLICATE_KEY));
		}
	}
}
