/*
 * Calls the built-in sp_* procedures by name through stored-procedure commands, mostly on the data
 * folder OpenDataFolder opens and once on a system connection. The schema test covers table lists,
 * field definitions, keys, field schema with list data, defaults and the calls that describe
 * procedures. The section test formats, unformats and splits the ACCOUNT field by the folder's
 * sections.
 */
using System;
using System.Data;
using NUnit.Framework;
using Sage.Configuration;

namespace Sage.Data.CRE
{
	/// <summary>
	/// The built-in sp_* procedures, called by name as stored procedures through the provider on a
	/// data folder and on the system connection.
	/// </summary>
	[TestFixture]
	public class SystemStoredProcedureTests : OpenDataFolder
	{
		/// <summary>
		/// The first table of a procedure's result; parameters are name/value pairs.
		/// </summary>
		private static DataTable Call(tsDbConnection connection, string procedure, params object[] parameters)
		{
			tsDbCommand command = connection.CreateCommand();
			command.CommandType = CommandType.StoredProcedure;
			command.CommandText = procedure;
			// Parameters come as name/value pairs, so their count must be even.
			for (int i = 0; i < parameters.Length; i += 2)
			{
				command.Parameters.Add(new tsDbDataParameter((string)parameters[i], parameters[i + 1]));
			}
			int affected;
			// Execute returns an object; for these procedures it is a DataSet, and only its first
			// table is used.
			return ((DataSet)command.Execute(out affected)).Tables[0];
		}

		private static object[] Column(DataTable table, string column)
		{
			// Select() with no filter returns every row of the table.
			return Array.ConvertAll(table.Select(), r => r[column]);
		}

		[Test]
		public void SchemaProceduresDescribeTablesFieldsKeysAndDefaults()
		{
			string costs = TestDataFolder.CostCodes;
			CollectionAssert.Contains(Column(Call(_connection, "sp_getTableNames"), "TABLE_NAME"), costs);
			DataTable fields = Call(_connection, "sp_getFieldDefinitions", "@TableName", costs);
			// Row 3 is AMOUNT because the definitions follow dictionary order: CODE, DESCRIPTION,
			// ACCOUNT, AMOUNT.
			Assert.AreEqual(new object[] { "CODE", "System.String", "AMOUNT", "System.Double" },
				new object[] { fields.Rows[0]["Name"], fields.Rows[0]["DataType"], fields.Rows[3]["Name"], fields.Rows[3]["DataType"] });
			Assert.AreEqual(new object[] { "CODE" }, Column(Call(_connection, "sp_getPrimaryKeys", "@TableName", costs, "@Type", "DATA"), "FieldName"));
			DataTable schema = Call(_connection, "sp_getFieldSchemaData", "@TableName", costs, "@Type", "DATA", "@FieldName", "PHASE");
			// The list data is a nested DataSet, and its row 1 is PHASE's second item.
			Assert.AreEqual("Construction", ((DataSet)schema.Rows[0]["ListData"]).Tables[0].Rows[1]["Description"]);
			// STATUS takes the default item of its custom list
			DataRow defaults = Call(_connection, "sp_getDefaultValues", "@TableName", costs).Rows[0];
			Assert.AreEqual(new object[] { "", 0.0, "Open" }, new object[] { defaults["CODE"], defaults["AMOUNT"], defaults["STATUS"] });

			// The procedure is named by assembly path, type name and method name, separated by
			// semicolons.
			string sections = Paths.SharedFolderItem("Sage.Business.CRE.FormattingServiceSP.dll") + ";Sage.Business.CRE.FormattingServiceSP;spSections";
			StringAssert.StartsWith("CREATE PROCEDURE spSections()", (string)Call(_connection, "sp_getOriginalQuery", "@StoredProcedure", sections).Rows[0][0]);
			DataRow meta = Call(_connection, "sp_getStoredProcedureMetaInfo", "@StoredProcedureName", sections).Rows[0];
			Assert.AreEqual(new object[] { "CTL_TS_SECTIONS", "FLDCODE,SECTION,CNDESC,CSTYPE,CSLEN,CNPUNCT,CNTDEC,CNTRJ,CNTCAP" }, meta.ItemArray);
			Assert.AreEqual(new object[] { "@TableName", "@FieldName", "@Section", "@Text" },
				Column(Call(_connection, "sp_getStoredProcedureParameters", "@StoredProcedureName", "sp_getSection"), "ParameterName"));

			tsDbConnection system = new tsDbConnection();
			// The system connection is built from its own connection info and lists the data
			// tables, including the cost-code table.
			system.ConnectionString = new SystemConnectionInfo().ConnectionString;
			system.Open();
			CollectionAssert.Contains(Column(Call(system, "sp_getDataTableNames"), "TableNames"), costs);
			system.Close();
		}

		[Test]
		public void SectionedFieldsAreFormattedByTheFolderSections()
		{
			string costs = TestDataFolder.CostCodes;
			Func<DataTable, object> result = table => table.Rows[0][0];
			// ACCOUNT has correspondence code 7, and the folder defines two sections for it:
			// Division (length 3, '-' punctuation, capitals) and Account (length 4, right
			// justified).
			Assert.AreEqual("2", result(Call(_connection, "sp_getSectionCount", "@TableName", costs, "@FieldName", "ACCOUNT")));
			// "SIT  42" is 3 characters followed by 4 right-justified ones, so the formatted text
			// drops the padding and joins the sections with '-'.
			Assert.AreEqual("SIT-42", result(Call(_connection, "sp_getFormattedText", "@TableName", costs, "@FieldName", "ACCOUNT", "@Text", "SIT  42")));
			// Going the other way, "sit-42" gets section 1 in capitals and section 2
			// right-justified back to width 4.
			Assert.AreEqual("SIT  42", result(Call(_connection, "sp_getUnformattedText", "@TableName", costs, "@FieldName", "ACCOUNT", "@Text", "sit-42")));
			Assert.AreEqual("42", result(Call(_connection, "sp_getSection", "@TableName", costs, "@FieldName", "ACCOUNT", "@Section", 2, "@Text", "SIT  42")));
			Assert.AreEqual("SIT", result(Call(_connection, "sp_getFormattedTextBySection", "@TableName", costs, "@FieldName", "ACCOUNT", "@Text", "SIT  42", "@Section", 1)));
			// Matching the unformatted value CON finds only code 200, whose account is "CON 117".
			DataTable like = Call(_connection, "sp_getRecordsLikeSectioned", "@TableName", costs, "@FieldName", "ACCOUNT",
				"@SelectFieldsCommaDelimited", "CODE, ACCOUNT", "@UnformattedFieldValue", "CON");
			Assert.AreEqual(new object[] { "200" }, Column(like, "CODE"));
		}
	}
}
