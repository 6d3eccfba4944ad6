using System;
using System.Collections;
using System.Collections.Specialized;
using System.Data;
using System.Reflection;
using NUnit.Framework;

namespace Sage.Data.CRE
{
	/// <summary>
	/// The xSQL pipeline: parse a script, generate the methods from the embedded templates and
	/// compile them with the helper functions, then run them against a bridge that records what
	/// the generated code asks of it.
	/// </summary>
	[TestFixture]
	public class XSqlTests
	{
		[Test]
		public void ScriptCompilesToMethodsThatScanAndDeleteThroughTheBridge()
		{
			RecordingBridge bridge = new RecordingBridge();
			xSQLController controller = new xSQLController();
			controller.Initialize(bridge);
			ArrayList procedures = controller.Parse(
				"CREATE PROCEDURE spSections (@code String) AS SELECT DISTINCT FLDCODE, SECTION FROM CTL_TS_SECTIONS\n" +
				"  WHERE FLDCODE=@code and (SECTION<>0) ORDER BY SECTION\n\n" +
				"-- removes a field's sections\n" +
				"CREATE PROCEDURE spDrop (@code String) AS DELETE FROM CTL_TS_SECTIONS WHERE FLDCODE=@code");
			controller.GenerateCode(procedures);
			controller.Compile(procedures, "tmp", "Sections", "", "", "");

			StoredProcedure select = (StoredProcedure)procedures[0];
			object[] arguments = { "GL", bridge, 0 };
			DataSet result = (DataSet)select.Execute(arguments);
			Assert.AreEqual("CTL_TS_SECTIONS|" + " FLDCODE = __paramcode   AND   SECTION <> 0 " + "|GL|FLDCODE,SECTION", bridge.Call);
			Assert.AreEqual(LockAction.NONE, bridge.Action);
			Assert.AreEqual(1, result.Tables[0].Rows.Count, "DISTINCT");
			Assert.AreEqual("SECTION", result.Tables[0].DefaultView.Sort);
			Assert.AreEqual(1, arguments[2]);

			StoredProcedure delete = (StoredProcedure)procedures[1];
			Assert.AreEqual("-- removes a field's sections", delete.CommentBlock);
			arguments = new object[] { "AP", bridge, 0 };
			delete.Execute(arguments);
			Assert.AreEqual("CTL_TS_SECTIONS|" + " FLDCODE = __paramcode " + "|AP", bridge.Call);
			Assert.AreEqual(QueryType.DELETE, bridge.Query);
			Assert.AreEqual(1, arguments[2]);
		}

		/// <summary>
		/// Knows one table, CTL_TS_SECTIONS, whose SECTION field is a short and the rest strings;
		/// every scan returns the same two rows.
		/// </summary>
		private class RecordingBridge : IDataBridge
		{
			public string Call;
			public LockAction Action;
			public QueryType Query;

			public bool ValidTableName(string tableName)
			{
				return tableName == "CTL_TS_SECTIONS";
			}

			public ITSFieldInfo GetFieldObject(string tableName, string fieldName)
			{
				TSFieldInfo field = new TSFieldInfo();
				field.Name = fieldName;
				field.DataType = fieldName == "SECTION" ? typeof(short) : typeof(string);
				return field;
			}

			public DataTable ExecuteScan(string tablename, string filters, Hashtable parameterHash, Hashtable tableAliases, StringCollection selectFields, Hashtable fieldAliases, LockAction action)
			{
				string[] fields = new string[selectFields.Count];
				selectFields.CopyTo(fields, 0);
				Call = string.Join("|", new string[] { tablename, filters, (string)parameterHash["__paramcode"], string.Join(",", fields) });
				Action = action;
				DataTable table = new DataTable(tablename);
				table.Columns.Add("FLDCODE");
				table.Columns.Add("SECTION", typeof(short));
				table.Rows.Add("GL", (short)1);
				table.Rows.Add("GL", (short)1);
				return table;
			}

			public void ExecuteNonQuery(string tablename, string filters, Hashtable parameterHash, Hashtable fields, QueryType queryType, out int recordsAffected)
			{
				Call = string.Join("|", new string[] { tablename, filters, (string)parameterHash["__paramcode"] });
				Query = queryType;
				recordsAffected = 1;
			}

			public void OpenConnection(string datafolder, string connectiontype, string username, string password, OpenOptions options) { throw new NotSupportedException(); }
			public void CloseConnection() { throw new NotSupportedException(); }
			public IDataBridge GetSystemConnection() { throw new NotSupportedException(); }
			public string DataFolder { get { throw new NotSupportedException(); } }
			public DataTable GetRecordCount(string tableName) { throw new NotSupportedException(); }
			public void GetFieldDefSchema(DataTable table) { throw new NotSupportedException(); }
			public string[] GetTableNames() { throw new NotSupportedException(); }
			public ArrayList GetFields(string tablename) { throw new NotSupportedException(); }
			public string GetTableName(string path, string recordType) { throw new NotSupportedException(); }
			public void CreateFile(string filename, string dictionaryname, int fileCode) { throw new NotSupportedException(); }
			public ITSTransaction GetTransaction() { throw new NotSupportedException(); }
		}
	}
}
