/*
 * Builds a test data folder, reads the schema rows of three tables through sp_getSchemaData, and
 * checks each row's DataType against the bridge's field info at the same position. It then checks
 * a sample of fields from those tables for dictionary type, byte size, signedness, CLR type and
 * DbType. The folder and connection are released in finally, whether or not the asserts pass.
 */
using System;
using System.Collections;
using System.Data;
using NUnit.Framework;

namespace Sage.Data.CRE
{
	/// <summary>
	/// The type mapping of field definitions: the CLR and DbType each dictionary field type gives
	/// in the schema rows, which must equal the type the records carry.
	/// </summary>
	[TestFixture]
	public class FieldTypeTests
	{
		[Test]
		public void FieldTypesMapToTheTypesTheRecordsCarry()
		{
			string root = TestDataFolder.Make();
			tsDbConnection connection = TestDataFolder.Connect(root);
			IDataBridge bridge = connection.DataBridge;
			Hashtable types = new Hashtable();
			try
			{
				foreach (string table in new string[] { "CTL_TS_COMPANY_INFORMATION", "CTL_TS_CUSTOM_LISTS", TestDataFolder.CostCodes })
				{
					int affected;
					DataTable schema = SystemStoredProcedures.sp_getSchemaData(table, "DATA", bridge, out affected).Tables[0];
					ArrayList fields = bridge.GetFields(table);
					// Schema rows and bridge fields are compared by index, so both must list the
					// same fields in the same order.
					Assert.AreEqual(fields.Count, schema.Rows.Count);
					for (int i = 0; i < fields.Count; i++)
					{
						DataRow row = schema.Rows[i];
						Assert.AreEqual(((ITSFieldInfo)fields[i]).DataType, row["DataType"], (string)row["ColumnName"]);
						// The key is the column name alone, so a name found in two tables keeps
						// the later table's values. ProviderType is cast to DbType so it can be
						// compared with the expected enum values.
						types[row["ColumnName"]] = new object[] { row["FieldType"], row["Bytes"], row["NumericSigned"], row["DataType"], (DbType)Convert.ToInt32(row["ProviderType"]) };
					}
				}
				Assert.AreEqual(new object[] { "X_ALPHA", 6, true, typeof(string), DbType.String }, types["CODE"]);
				// AMOUNT is a D2 field in the job dictionary, and that dictionary type comes out
				// as an 8-byte X_NUMERIC read as double.
				Assert.AreEqual(new object[] { "X_NUMERIC", 8, true, typeof(double), DbType.Double }, types["AMOUNT"], "decimal places make a double");
				Assert.AreEqual(new object[] { "X_NUMERIC", 2, true, typeof(short), DbType.Int16 }, types["ACTMTHD"]);
				// FLDCOD (U2) and LSTIDX (U4) come out unsigned, while ACTMTHD (S2) stays signed.
				Assert.AreEqual(new object[] { "X_NUMERIC", 2, false, typeof(ushort), DbType.UInt16 }, types["FLDCOD"]);
				Assert.AreEqual(new object[] { "X_NUMERIC", 4, false, typeof(uint), DbType.UInt32 }, types["LSTIDX"]);
				Assert.AreEqual(new object[] { "X_CHECKBOX", 1, true, typeof(bool), DbType.Boolean }, types["LSTDEF"]);
				Assert.AreEqual(new object[] { "X_LIST", 2, true, typeof(short), DbType.Int16 }, types["PHASE"]);
				Assert.AreEqual(new object[] { "X_DATE", 1, true, typeof(DateTime), DbType.DateTime }, types["STARTED"]);
			}
			finally
			{
				connection.Close();
				TestDataFolder.Remove(root);
			}
		}
	}
}
