/*
 * Runs against the data folder opened by OpenDataFolder, through its _connection and _root. The
 * first two tests take xSQL text through xSQLController in the order Initialize, Parse,
 * GenerateCode and Compile; only after that is each StoredProcedure executed on the bridge. The
 * third test goes through DataAccessor with "call dll;type;method" command texts, whose typed
 * [!Type:@p] arguments are filled by name from a WorkingSet. Reads and CREATE FILE succeed on this
 * folder, while DELETE, INSERT and UPDATE are refused with a write-permission message.
 */
using System;
using System.Collections;
using System.Data;
using System.IO;
using System.Reflection;
using NUnit.Framework;
using Sage.AOF;
using Sage.Configuration;
using Sage.Data.AOF;

namespace Sage.Data.CRE
{
	/// <summary>
	/// xSQL procedures parsed, generated from the embedded templates, compiled at run time and run
	/// on a data folder; and the stored-procedure dlls called by "Call dll;type;method [!Type:@p]"
	/// through DataAccessor, with the command texts their command providers give.
	/// </summary>
	[TestFixture]
	public class XSqlTests : OpenDataFolder
	{
		[Test]
		public void ScriptCompilesToProceduresThatRunOnTheFolder()
		{
			xSQLController controller = new xSQLController();
			controller.Initialize(_connection.DataBridge);
			// Blank lines separate the seven procedures. The "--" line before spDrop becomes that
			// procedure's CommentBlock, so procedures[4] is spDrop and [5] and [6] are spAdd and
			// spPrice.
			ArrayList procedures = controller.Parse(
				"CREATE PROCEDURE spOpen (@status String) AS SELECT DISTINCT STATUS, PHASE FROM JCM_ACME_COST_CODE\n" +
				"  WHERE STATUS = @status ORDER BY PHASE\n\n" +
				"CREATE PROCEDURE spTotal () AS SELECT SUM(AMOUNT) FROM JCM_ACME_COST_CODE\n\n" +
				"CREATE PROCEDURE spNamed () AS SELECT C.CODE, S.CNDESC FROM JCM_ACME_COST_CODE AS C, CTL_TS_SECTIONS AS S WHERE C.PHASE = S.SECTION\n\n" +
				"CREATE PROCEDURE spNew (@name String) AS CREATE FILE \"@name\" WITH \"JCM\"\n\n" +
				"-- removes a cost code\n" +
				"CREATE PROCEDURE spDrop (@code String) AS DELETE FROM JCM_ACME_COST_CODE WHERE CODE = @code\n\n" +
				"CREATE PROCEDURE spAdd (@code String) AS INSERT INTO JCM_ACME_COST_CODE (CODE, DESCRIPTION) VALUES (@code, 'Roofing')\n\n" +
				"CREATE PROCEDURE spPrice (@code String) AS UPDATE JCM_ACME_COST_CODE SET AMOUNT = 5 WHERE CODE = @code");
			controller.GenerateCode(procedures);
			// Compile is called on the same list after GenerateCode has filled it with code.
			controller.Compile(procedures, "tmp", "Costs", "", "", "");
			IDataBridge bridge = _connection.DataBridge;

			// Execute takes the procedure's own parameters first, then the bridge and 0. spOpen
			// gets "Open" for @status, and procedures without parameters get only the bridge and
			// 0. The result is a DataSet whose first table holds the rows.
			DataTable open = ((DataSet)((StoredProcedure)procedures[0]).Execute(new object[] { "Open", bridge, 0 })).Tables[0];
			Assert.AreEqual(2, open.Rows.Count, "DISTINCT");
			// ORDER BY PHASE appears as the table's DefaultView.Sort, so the order comes from the
			// view.
			Assert.AreEqual("PHASE", open.DefaultView.Sort);
			Assert.AreEqual(4680.75, ((DataSet)((StoredProcedure)procedures[1]).Execute(new object[] { bridge, 0 })).Tables[0].Rows[0][0]);
			// The aliases C and S join the two tables on PHASE = SECTION, one row per matching
			// cost code.
			DataTable named = ((DataSet)((StoredProcedure)procedures[2]).Execute(new object[] { bridge, 0 })).Tables[0];
			Assert.AreEqual(new object[] { "100", "Division", "200", "Account" }, new object[] { named.Rows[0][0], named.Rows[0][1], named.Rows[1][0], named.Rows[1][1] });

			((StoredProcedure)procedures[3]).Execute(new object[] { "DELTA", bridge, 0 });
			Assert.IsTrue(bridge.ValidTableName("JCM_DELTA_COST_CODE"));

			Assert.AreEqual("-- removes a cost code", ((StoredProcedure)procedures[4]).CommentBlock);
			for (int i = 4; i < 7; i++)
			{
				StoredProcedure write = (StoredProcedure)procedures[i];
				// Execute runs the compiled code by reflection, so the refusal arrives wrapped in
				// TargetInvocationException. The inner message is checked, with the procedure name
				// as the failure text.
				TargetInvocationException refused = Assert.Throws<TargetInvocationException>(delegate { write.Execute(new object[] { "400", bridge, 0 }); });
				Assert.AreEqual("You do not have write permission.", refused.InnerException.Message, write.Name);
			}
		}

		[Test]
		public void ParameterTypesAnyCaseAndLiteralsWithBackslashesAndQuotesCompile()
		{
			xSQLController controller = new xSQLController();
			controller.Initialize(_connection.DataBridge);
			// The lower-case type name "string" and a literal holding a backslash and double
			// quotes must both survive code generation and compile; spAdd still runs far enough to
			// be refused for writing.
			ArrayList procedures = controller.Parse(
				"CREATE PROCEDURE spByStatus (@status string) AS SELECT CODE FROM JCM_ACME_COST_CODE WHERE STATUS = @status\n\n" +
				"CREATE PROCEDURE spAdd (@code String) AS INSERT INTO JCM_ACME_COST_CODE (CODE, DESCRIPTION) VALUES (@code, 'Roof\\Gutter \"A\"')");
			controller.GenerateCode(procedures);
			controller.Compile(procedures, "tmp", "Literals", "", "", "");
			IDataBridge bridge = _connection.DataBridge;

			Assert.AreEqual(2, ((DataSet)((StoredProcedure)procedures[0]).Execute(new object[] { "Open", bridge, 0 })).Tables[0].Rows.Count);
			StoredProcedure add = (StoredProcedure)procedures[1];
			TargetInvocationException refused = Assert.Throws<TargetInvocationException>(delegate { add.Execute(new object[] { "400", bridge, 0 }); });
			Assert.AreEqual("You do not have write permission.", refused.InnerException.Message);

			tsDbDataParameter binary = new tsDbDataParameter("@data", new byte[] { 1, 2 });
			binary.DbType = DbType.Binary;
			// For a Binary parameter, GetConvertedValue gives back the same bytes that were passed
			// in.
			Assert.AreEqual(new byte[] { 1, 2 }, binary.GetConvertedValue());
		}

		[Test]
		public void StoredProcedureDllsAreCalledThroughTheAccessor()
		{
			AccountingConnectionInfo info = new AccountingConnectionInfo(_root);
			DataAccessor accessor = new DataAccessor(info);
			WorkingSet parameters = new WorkingSet();
			// The types given here, ushort, string, string and int, stand beside the !String and
			// !Int32 tags used in the command texts below; the WorkingSet supplies each value by
			// its name.
			parameters.AddValue("@fieldCode", (ushort)7);
			parameters.AddValue("@name", "GAMMA");
			parameters.AddValue("@dictionary", "JCM");
			parameters.AddValue("@fileCode", 3);

			// 025, named by 024's command provider
			DataTable sections = accessor.GetDataTable("RAW_DB_COMMANDS", new Sage.Data.CRE.Shared.CommandProvider().Command("GetFieldCodeSections"), parameters);
			// Select() with no filter returns every row, and ConvertAll keeps only CNDESC from
			// each, in table order.
			Assert.AreEqual(new object[] { "Division", "Account" }, Array.ConvertAll(sections.Select(), r => r["CNDESC"]));
			// 004, as 013's FormatCommandProvider names spSections
			DataTable formats = accessor.GetDataTable("RAW_DB_COMMANDS", "call " + Paths.SharedFolderItem("Sage.Business.CRE.FormattingServiceSP.dll") + ";Sage.Business.CRE.FormattingServiceSP;spSections");
			Assert.AreEqual(3, formats.Rows[0]["Length"]);
			// 002, as 012's CommandProvider names createFile
			accessor.ExecuteNonQueryCommand("RAW_DB_COMMANDS", "Call " + Paths.SharedFolderItem("Sage.Business.CRE.StoredProcedures.dll") + ";Sage.Business.CRE.StoredProcedures;spCreateFile [!String:@name] [!String:@dictionary] [!Int32:@fileCode]", parameters);
			// COUNT(*) of 0 shows that spCreateFile made the GAMMA table and that it has no rows.
			Assert.AreEqual(0, accessor.ExecuteScalarCommand("RAW_DB_COMMANDS", "SELECT COUNT(*) FROM JCM_GAMMA_COST_CODE"));
			// 011
			DataTable interfaces = accessor.GetDataTable("RAW_DB_COMMANDS", "call " + Paths.SharedFolderItem("Sage.Business.CRE.AppDataStoredProcedures.dll") + ";Sage.Business.CRE.AppDataStoredProcedures;CTLInterfaceDefs");
			Assert.AreEqual(new object[] { "JC", "GL", true }, new object[] { interfaces.Rows[0]["SRCAPPL"], interfaces.Rows[0]["DSTAPPL"], interfaces.Rows[0]["CRTENTR"] });
			((PervasiveAccessProvider)accessor.Provider).RemoveConnections(info.ConnectionString);
		}
	}
}
