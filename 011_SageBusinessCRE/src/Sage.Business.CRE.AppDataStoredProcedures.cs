/*
 * Provides static methods that read, insert, update and delete rows in three tables
 * (CTL_TS_INTERFACES, CTL_TS_COMPANY_INFORMATION and CTL_TS_FILE_LOCATIONS) through a
 * caller-supplied IDataBridge. Each read builds a column list and empty filter, order and
 * expression Hashtables, calls ExecuteScan, and wraps the returned DataTable in a new DataSet.
 * Each write packs values into Hashtables and calls ExecuteNonQuery with a QueryType and a where
 * string. Update and delete match rows on the prior value of every column rather than on a key, so
 * callers must pass back exactly what they read. Nothing is kept between calls, and every row
 * count reaches the caller through the recordsaffected out parameter.
 */
namespace Sage.Business.CRE{
	#region Using Directives 
	using System;
	using Sage.Data.CRE;
	using System.Data;
	using System.Collections;
	using System.Collections.Specialized;
		#endregion
	/// <summary>
	/// The class has no fields and only static members, so calls share no state. Each method names
	/// its table as a literal string, so a schema change means editing that string, the attributes
	/// and the column names together.
	/// </summary>
	public class AppDataStoredProcedures
	{
		
		
		
		// Procedure CTLInterfaceDefs
		/// <summary>
		/// Get a list of Interfaces.
		/// </summary>
		/// <param name="dbconnection">Data Connection</param>
		[StoredProcedureOriginalQuery("CREATE PROCEDURE CTLInterfaceDefs() AS SELECT  SRCAPPL, DSTAPPL, CRTENTR, UPDCTRL, CTRLTOT FROM    CTL_TS_INTERFACES")]
		[StoredProcedureColumns(new String[]{"SRCAPPL","DSTAPPL","CRTENTR","UPDCTRL","CTRLTOT"})]
		[StoredProcedureTableName("CTL_TS_INTERFACES")]
		public static System.Data.DataSet CTLInterfaceDefs(IDataBridge dbconnection, out int recordsaffected)
		{
			#region Argument Checking
			// Every method starts with this guard. A null bridge raises StoredProcedureException
			// before any collection is built. Because the method exits by throwing,
			// recordsaffected is never assigned on this path.
			if ( dbconnection == null ) throw new StoredProcedureException("Bad Connection");
			#endregion
			// A fresh DataSet is created on every call and is the only thing returned, so callers
			// reach the rows through Tables[0].
			DataSet ReturnSet = new DataSet();
			
			#region Column Names
			// These five names must match both the StoredProcedureColumns attribute and the SELECT
			// list in the original query. Their order here is the order handed to ExecuteScan.
			StringCollection ColumnNames = new StringCollection();
			ColumnNames.Add("SRCAPPL");
			ColumnNames.Add("DSTAPPL");
			ColumnNames.Add("CRTENTR");
			ColumnNames.Add("UPDCTRL");
			ColumnNames.Add("CTRLTOT");
			#endregion
			
			#region Filter/Order By Table
			// New Routine
			Hashtable Filter = new Hashtable();
			// Filter, OrderBy and isFieldExpression stay empty and the where argument is an empty
			// string, which mirrors the original query having no WHERE or ORDER BY.
			Hashtable OrderBy = new Hashtable();
			Hashtable isFieldExpression = new Hashtable();
			#endregion
			DataTable ReturnTable = null;
            // Zero is the count left in place when no table comes back. A missing table and an
            // empty table therefore both report 0.
            recordsaffected = 0;
			// Do the scan
			ReturnTable = dbconnection.ExecuteScan("CTL_TS_INTERFACES","", Filter, OrderBy, ColumnNames, isFieldExpression, LockAction.NoLock);
			// add table to dataset
			ReturnSet.Tables.Add(ReturnTable);						
			// Sort (if exists) and set profile						
			if(ReturnTable!=null) 
			{
				// Assigning an empty string clears any sort on the default view, so the view shows
				// rows in the order the table holds them.
				ReturnSet.Tables[0].DefaultView.Sort="";
				// For a read, recordsaffected is the number of rows fetched; for example, a table
				// holding 3 interface rows reports 3.
				recordsaffected = ReturnSet.Tables[0].Rows.Count;
			}
			return ReturnSet;
		}
		// Procedure CTLInterfaceDefs_INSERT
		/// <summary>
		/// Inserts values into the table.
		/// </summary>
		/// <param name="dbconnection">Data Connection</param>
		[StoredProcedureOriginalQuery("CREATE PROCEDURE CTLInterfaceDefs_INSERT (@SRCAPPL System.String,@DSTAPPL System.String,@CRTENTR System.Boolean,@UPDCTRL System.Int16,@CTRLTOT System.Boolean) AS insert into CTL_TS_INTERFACES ( SRCAPPL, DSTAPPL, CRTENTR, UPDCTRL, CTRLTOT)  VALUES( @SRCAPPL, @DSTAPPL, @CRTENTR, @UPDCTRL, @CTRLTOT)")]
		[StoredProcedureTableName("CTL_TS_INTERFACES")]
		
		public static void CTLInterfaceDefs_INSERT(System.String __paramSRCAPPL,System.String __paramDSTAPPL,System.Boolean __paramCRTENTR,System.Int16 __paramUPDCTRL,System.Boolean __paramCTRLTOT, IDataBridge dbconnection, out int recordsaffected)
		{
			#region Argument Checking
			// This guard must stay first because every later step dereferences dbconnection.
			if ( dbconnection == null ) throw new StoredProcedureException("Bad Connection");
			#endregion
            // This zero is only a placeholder. recordsaffected is passed as out to ExecuteNonQuery
            // below, so the value the bridge assigns replaces it.
            recordsaffected = 0;
			// New Routine
			Hashtable SetCol = new Hashtable();
            // SetCol maps each real column name to the value to write. Hashtable.Add throws
            // ArgumentException on a repeated key, so each column may appear only once. A null
            // string is stored as a null value rather than rejected.
            SetCol.Add("SRCAPPL", __paramSRCAPPL);
            SetCol.Add("DSTAPPL", __paramDSTAPPL);
            SetCol.Add("CRTENTR", __paramCRTENTR);
            SetCol.Add("UPDCTRL", __paramUPDCTRL);
            SetCol.Add("CTRLTOT", __paramCTRLTOT);

			Hashtable KeyCol = new Hashtable();
            // KeyCol holds the same five values again, keyed by the parameter-style __param names
            // instead of column names. The insert's where text is empty, so none of these keys is
            // referenced by it.
            KeyCol.Add("__paramSRCAPPL", __paramSRCAPPL);
            KeyCol.Add("__paramDSTAPPL", __paramDSTAPPL);
            KeyCol.Add("__paramCRTENTR", __paramCRTENTR);
            KeyCol.Add("__paramUPDCTRL", __paramUPDCTRL);
            KeyCol.Add("__paramCTRLTOT", __paramCTRLTOT);

            // The empty where string together with QueryType.Insert selects an insert built from
            // SetCol. The bridge's count comes back through recordsaffected.
            dbconnection.ExecuteNonQuery("CTL_TS_INTERFACES","", KeyCol, SetCol, QueryType.Insert, out recordsaffected);
		}
		// Procedure CTLInterfaceDefs_UPDATE
		/// <summary>
		/// Updates values into the table.
		/// </summary>
		/// <param name="dbconnection">Data Connection</param>
		[StoredProcedureOriginalQuery("CREATE PROCEDURE CTLInterfaceDefs_UPDATE (@SRCAPPL System.String,@Original_SRCAPPL System.String,@DSTAPPL System.String,@Original_DSTAPPL System.String,@CRTENTR System.Boolean,@Original_CRTENTR System.Boolean,@UPDCTRL System.Int16,@Original_UPDCTRL System.Int16,@CTRLTOT System.Boolean,@Original_CTRLTOT System.Boolean) AS update CTL_TS_INTERFACES SET  SRCAPPL=@SRCAPPL, DSTAPPL=@DSTAPPL, CRTENTR=@CRTENTR, UPDCTRL=@UPDCTRL, CTRLTOT=@CTRLTOT  WHERE  SRCAPPL=@Original_SRCAPPL and DSTAPPL=@Original_DSTAPPL and CRTENTR=@Original_CRTENTR and UPDCTRL=@Original_UPDCTRL and CTRLTOT=@Original_CTRLTOT")]
		[StoredProcedureTableName("CTL_TS_INTERFACES")]
		
		public static void CTLInterfaceDefs_UPDATE(System.String __paramSRCAPPL,System.String __paramOriginal_SRCAPPL,System.String __paramDSTAPPL,System.String __paramOriginal_DSTAPPL,System.Boolean __paramCRTENTR,System.Boolean __paramOriginal_CRTENTR,System.Int16 __paramUPDCTRL,System.Int16 __paramOriginal_UPDCTRL,System.Boolean __paramCTRLTOT,System.Boolean __paramOriginal_CTRLTOT, IDataBridge dbconnection, out int recordsaffected)
		{
			#region Argument Checking
			// Same null-connection guard as the other methods, checked before any Hashtable is
			// built.
			if ( dbconnection == null ) throw new StoredProcedureException("Bad Connection");
			#endregion
            // This placeholder is overwritten, because the bridge call below receives
            // recordsaffected as an out argument.
            recordsaffected = 0;
			// New Routine
			Hashtable SetCol = new Hashtable();
            // SetCol holds only the new values, and all five columns are written every time,
            // including any the caller left unchanged.
            SetCol.Add("SRCAPPL", __paramSRCAPPL);
            SetCol.Add("DSTAPPL", __paramDSTAPPL);
            SetCol.Add("CRTENTR", __paramCRTENTR);
            SetCol.Add("UPDCTRL", __paramUPDCTRL);
            SetCol.Add("CTRLTOT", __paramCTRLTOT);

			Hashtable KeyCol = new Hashtable();
            // KeyCol holds both the new and the Original_ value of each column, ten entries in
            // all. The where text below names the five Original_ keys exactly as spelled here, so
            // renaming a key here means renaming it there too.
            KeyCol.Add("__paramSRCAPPL", __paramSRCAPPL);
            KeyCol.Add("__paramOriginal_SRCAPPL", __paramOriginal_SRCAPPL);
            KeyCol.Add("__paramDSTAPPL", __paramDSTAPPL);
            KeyCol.Add("__paramOriginal_DSTAPPL", __paramOriginal_DSTAPPL);
            KeyCol.Add("__paramCRTENTR", __paramCRTENTR);
            KeyCol.Add("__paramOriginal_CRTENTR", __paramOriginal_CRTENTR);
            KeyCol.Add("__paramUPDCTRL", __paramUPDCTRL);
            KeyCol.Add("__paramOriginal_UPDCTRL", __paramOriginal_UPDCTRL);
            KeyCol.Add("__paramCTRLTOT", __paramCTRLTOT);
            KeyCol.Add("__paramOriginal_CTRLTOT", __paramOriginal_CTRLTOT);

            // The where text compares every column with its original value, so a row is changed
            // only when all five columns still hold what the caller passed as originals. For
            // example, with Original_UPDCTRL 1 and UPDCTRL 2, a row whose UPDCTRL is now 3 fails
            // the comparison and is left alone. Two identical rows would both match and both be
            // updated.
            dbconnection.ExecuteNonQuery("CTL_TS_INTERFACES"," SRCAPPL = __paramOriginal_SRCAPPL   AND   DSTAPPL = __paramOriginal_DSTAPPL   AND   CRTENTR = __paramOriginal_CRTENTR   AND   UPDCTRL = __paramOriginal_UPDCTRL   AND   CTRLTOT = __paramOriginal_CTRLTOT ", KeyCol, SetCol, QueryType.Update, out recordsaffected);
		}
		// Procedure CTLInterfaceDefs_DELETE
		/// <summary>
		/// Deletes value from the table.
		/// </summary>
		/// <param name="dbconnection">Data Connection</param>
		[StoredProcedureOriginalQuery("CREATE PROCEDURE CTLInterfaceDefs_DELETE (@Original_SRCAPPL System.String,@Original_DSTAPPL System.String,@Original_CRTENTR System.Boolean,@Original_UPDCTRL System.Int16,@Original_CTRLTOT System.Boolean) AS delete from CTL_TS_INTERFACES   WHERE  SRCAPPL=@Original_SRCAPPL and DSTAPPL=@Original_DSTAPPL and CRTENTR=@Original_CRTENTR and UPDCTRL=@Original_UPDCTRL and CTRLTOT=@Original_CTRLTOT")]
		[StoredProcedureTableName("CTL_TS_INTERFACES")]
		
		public static void CTLInterfaceDefs_DELETE(System.String __paramOriginal_SRCAPPL,System.String __paramOriginal_DSTAPPL,System.Boolean __paramOriginal_CRTENTR,System.Int16 __paramOriginal_UPDCTRL,System.Boolean __paramOriginal_CTRLTOT, IDataBridge dbconnection, out int recordsaffected)
		{
			#region Argument Checking
			// Guard first. Unlike the insert and update, this method sets recordsaffected only
			// after the keys are built.
			if ( dbconnection == null ) throw new StoredProcedureException("Bad Connection");
			#endregion
			// New Routine
			Hashtable KeyCol = new Hashtable();
            // Only the five Original_ values are needed, because a delete writes nothing. They are
            // keyed by the names the where text below refers to.
            KeyCol.Add("__paramOriginal_SRCAPPL", __paramOriginal_SRCAPPL);
            KeyCol.Add("__paramOriginal_DSTAPPL", __paramOriginal_DSTAPPL);
            KeyCol.Add("__paramOriginal_CRTENTR", __paramOriginal_CRTENTR);
            KeyCol.Add("__paramOriginal_UPDCTRL", __paramOriginal_UPDCTRL);
            KeyCol.Add("__paramOriginal_CTRLTOT", __paramOriginal_CTRLTOT);

            // This placeholder is replaced by the out assignment in the call that follows, so
            // moving it has no effect on the reported count.
            recordsaffected = 0;
            // SetCol is passed as null because a delete has no values to write. Every row whose
            // five columns all equal the originals matches, so duplicate rows are all removed and
            // the count reflects each one.
            dbconnection.ExecuteNonQuery("CTL_TS_INTERFACES", " SRCAPPL = __paramOriginal_SRCAPPL   AND   DSTAPPL = __paramOriginal_DSTAPPL   AND   CRTENTR = __paramOriginal_CRTENTR   AND   UPDCTRL = __paramOriginal_UPDCTRL   AND   CTRLTOT = __paramOriginal_CTRLTOT ", KeyCol, null, QueryType.Delete, out recordsaffected);
		}
		
		// Procedure CTLCompanyInfo
		/// <summary>
		/// Get a list of Company Information.
		/// </summary>
		/// <param name="dbconnection">Data Connection</param>
		[StoredProcedureOriginalQuery("CREATE PROCEDURE CTLCompanyInfo () AS SELECT CMPNAME, ADDR1, ADDR2, CMPCITY, CMPSTAT, CMPZIP, CMPPHN, ACTMTHD, BTCHTOT, SECID, DFTYPE, CMPFAX, CMPEML, CMPWA, DATAFID FROM CTL_TS_COMPANY_INFORMATION")]
		[StoredProcedureColumns(new String[]{"CMPNAME","ADDR1","ADDR2","CMPCITY","CMPSTAT","CMPZIP","CMPPHN","ACTMTHD","BTCHTOT","SECID","DFTYPE","CMPFAX","CMPEML","CMPWA","DATAFID"})]
		[StoredProcedureTableName("CTL_TS_COMPANY_INFORMATION")]
		public static System.Data.DataSet CTLCompanyInfo(IDataBridge dbconnection, out int recordsaffected)
		{
			#region Argument Checking
			// Same null-connection guard, placed before the DataSet and column list are created.
			if ( dbconnection == null ) throw new StoredProcedureException("Bad Connection");
			#endregion
			// As with the interface read, one new DataSet per call holds the single fetched table.
			DataSet ReturnSet = new DataSet();
			
			#region Column Names
			// Fifteen names are listed here, matching the StoredProcedureColumns attribute and the
			// SELECT in the original query one for one and in the same order.
			StringCollection ColumnNames = new StringCollection();
			ColumnNames.Add("CMPNAME");
			ColumnNames.Add("ADDR1");
			ColumnNames.Add("ADDR2");
			ColumnNames.Add("CMPCITY");
			ColumnNames.Add("CMPSTAT");
			ColumnNames.Add("CMPZIP");
			ColumnNames.Add("CMPPHN");
			ColumnNames.Add("ACTMTHD");
			ColumnNames.Add("BTCHTOT");
			ColumnNames.Add("SECID");
			ColumnNames.Add("DFTYPE");
			ColumnNames.Add("CMPFAX");
			ColumnNames.Add("CMPEML");
			ColumnNames.Add("CMPWA");
			ColumnNames.Add("DATAFID");
			#endregion
			
			#region Filter/Order By Table
			// New Routine
			Hashtable Filter = new Hashtable();
			// No filter or ordering is requested, so this read asks for every row of the table,
			// matching the original query's unconditioned SELECT.
			Hashtable OrderBy = new Hashtable();
			Hashtable isFieldExpression = new Hashtable();
			#endregion
			DataTable ReturnTable = null;
            // This stays 0 when no table is returned; otherwise it is set to the row count below.
            recordsaffected = 0;
			// Do the scan
			ReturnTable = dbconnection.ExecuteScan("CTL_TS_COMPANY_INFORMATION","", Filter, OrderBy, ColumnNames, isFieldExpression, LockAction.NoLock);
			// add table to dataset
			ReturnSet.Tables.Add(ReturnTable);						
			// Sort (if exists) and set profile						
			if(ReturnTable!=null) 
			{
				// Clearing the view's sort leaves rows in the order the table holds them.
				ReturnSet.Tables[0].DefaultView.Sort="";
				// The reported count is the number of rows read; a table holding one company row
				// reports 1.
				recordsaffected = ReturnSet.Tables[0].Rows.Count;
			}
			return ReturnSet;
		}
		// Procedure CTLCompanyInfo_UPDATE
		/// <summary>
		/// Updates a row on the table.
		/// </summary>
		/// <param name="dbconnection">Data Connection</param>
		[StoredProcedureOriginalQuery("CREATE PROCEDURE CTLCompanyInfo_UPDATE( @CMPNAME System.String, @Original_CMPNAME System.String, @ADDR1 System.String, @Original_ADDR1 System.String, @ADDR2 System.String, @Original_ADDR2 System.String, @CMPCITY System.String, @Original_CMPCITY System.String, @CMPSTAT System.String, @Original_CMPSTAT System.String, @CMPZIP System.String, @Original_CMPZIP System.String, @CMPPHN System.String, @Original_CMPPHN System.String, @ACTMTHD System.Int16, @Original_ACTMTHD System.Int16, @BTCHTOT System.Boolean, @Original_BTCHTOT System.Boolean, @SECID System.String, @Original_SECID System.String, @DFTYPE System.Int16, @Original_DFTYPE System.Int16, @CMPFAX System.String, @Original_CMPFAX System.String, @CMPEML System.String, @Original_CMPEML System.String, @CMPWA System.String, @Original_CMPWA System.String, @DATAFID System.String, @Original_DATAFID System.String) AS UPDATE CTL_TS_COMPANY_INFORMATION SET  CMPNAME=@CMPNAME, ADDR1=@ADDR1, ADDR2=@ADDR2, CMPCITY=@CMPCITY, CMPSTAT=@CMPSTAT, CMPZIP=@CMPZIP, CMPPHN=@CMPPHN, ACTMTHD=@ACTMTHD, BTCHTOT=@BTCHTOT, SECID=@SECID, DFTYPE=@DFTYPE, CMPFAX=@CMPFAX, CMPEML=@CMPEML, CMPWA=@CMPWA, DATAFID=@DATAFID WHERE CMPNAME=@Original_CMPNAME and ADDR1=@Original_ADDR1 and ADDR2=@Original_ADDR2 and CMPCITY=@Original_CMPCITY and CMPSTAT=@Original_CMPSTAT and CMPZIP=@Original_CMPZIP and CMPPHN=@Original_CMPPHN and ACTMTHD=@Original_ACTMTHD and BTCHTOT=@Original_BTCHTOT and SECID=@Original_SECID and DFTYPE=@Original_DFTYPE and CMPFAX=@Original_CMPFAX and CMPEML=@Original_CMPEML and CMPWA=@Original_CMPWA and DATAFID=@Original_DATAFID")]
		[StoredProcedureTableName("CTL_TS_COMPANY_INFORMATION")]
		public static void CTLCompanyInfo_UPDATE(System.String __paramCMPNAME,System.String __paramOriginal_CMPNAME,System.String __paramADDR1,System.String __paramOriginal_ADDR1,System.String __paramADDR2,System.String __paramOriginal_ADDR2,System.String __paramCMPCITY,System.String __paramOriginal_CMPCITY,System.String __paramCMPSTAT,System.String __paramOriginal_CMPSTAT,System.String __paramCMPZIP,System.String __paramOriginal_CMPZIP,System.String __paramCMPPHN,System.String __paramOriginal_CMPPHN,System.Int16 __paramACTMTHD,System.Int16 __paramOriginal_ACTMTHD,System.Boolean __paramBTCHTOT,System.Boolean __paramOriginal_BTCHTOT,System.String __paramSECID,System.String __paramOriginal_SECID,System.Int16 __paramDFTYPE,System.Int16 __paramOriginal_DFTYPE,System.String __paramCMPFAX,System.String __paramOriginal_CMPFAX,System.String __paramCMPEML,System.String __paramOriginal_CMPEML,System.String __paramCMPWA,System.String __paramOriginal_CMPWA,System.String __paramDATAFID,System.String __paramOriginal_DATAFID, IDataBridge dbconnection, out int recordsaffected)
		{
			#region Argument Checking
			// Guard first, so none of the thirty keyed values below are touched on a null
			// connection.
			if ( dbconnection == null ) throw new StoredProcedureException("Bad Connection");
			#endregion
            // This placeholder is overwritten by the out argument of ExecuteNonQuery.
            recordsaffected = 0;
			// New Routine
			Hashtable SetCol = new Hashtable();
            // All fifteen columns are written on every update, so changing only CMPPHN still needs
            // the other fourteen new values passed unchanged.
            SetCol.Add("CMPNAME", __paramCMPNAME);
            SetCol.Add("ADDR1", __paramADDR1);
            SetCol.Add("ADDR2", __paramADDR2);
            SetCol.Add("CMPCITY", __paramCMPCITY);
            SetCol.Add("CMPSTAT", __paramCMPSTAT);
            SetCol.Add("CMPZIP", __paramCMPZIP);
            SetCol.Add("CMPPHN", __paramCMPPHN);
            SetCol.Add("ACTMTHD", __paramACTMTHD);
            SetCol.Add("BTCHTOT", __paramBTCHTOT);
            SetCol.Add("SECID", __paramSECID);
            SetCol.Add("DFTYPE", __paramDFTYPE);
            SetCol.Add("CMPFAX", __paramCMPFAX);
            SetCol.Add("CMPEML", __paramCMPEML);
            SetCol.Add("CMPWA", __paramCMPWA);
            SetCol.Add("DATAFID", __paramDATAFID);

			Hashtable KeyCol = new Hashtable();
            // KeyCol pairs each new value with its Original_ value, thirty entries in all. Only
            // the fifteen Original_ keys appear in the where text below, and their spelling there
            // must match this table.
            KeyCol.Add("__paramCMPNAME", __paramCMPNAME);
            KeyCol.Add("__paramOriginal_CMPNAME", __paramOriginal_CMPNAME);
            KeyCol.Add("__paramADDR1", __paramADDR1);
            KeyCol.Add("__paramOriginal_ADDR1", __paramOriginal_ADDR1);
            KeyCol.Add("__paramADDR2", __paramADDR2);
            KeyCol.Add("__paramOriginal_ADDR2", __paramOriginal_ADDR2);
            KeyCol.Add("__paramCMPCITY", __paramCMPCITY);
            KeyCol.Add("__paramOriginal_CMPCITY", __paramOriginal_CMPCITY);
            KeyCol.Add("__paramCMPSTAT", __paramCMPSTAT);
            KeyCol.Add("__paramOriginal_CMPSTAT", __paramOriginal_CMPSTAT);
            KeyCol.Add("__paramCMPZIP", __paramCMPZIP);
            KeyCol.Add("__paramOriginal_CMPZIP", __paramOriginal_CMPZIP);
            KeyCol.Add("__paramCMPPHN", __paramCMPPHN);
            KeyCol.Add("__paramOriginal_CMPPHN", __paramOriginal_CMPPHN);
            KeyCol.Add("__paramACTMTHD", __paramACTMTHD);
            KeyCol.Add("__paramOriginal_ACTMTHD", __paramOriginal_ACTMTHD);
            KeyCol.Add("__paramBTCHTOT", __paramBTCHTOT);
            KeyCol.Add("__paramOriginal_BTCHTOT", __paramOriginal_BTCHTOT);
            KeyCol.Add("__paramSECID", __paramSECID);
            KeyCol.Add("__paramOriginal_SECID", __paramOriginal_SECID);
            KeyCol.Add("__paramDFTYPE", __paramDFTYPE);
            KeyCol.Add("__paramOriginal_DFTYPE", __paramOriginal_DFTYPE);
            KeyCol.Add("__paramCMPFAX", __paramCMPFAX);
            KeyCol.Add("__paramOriginal_CMPFAX", __paramOriginal_CMPFAX);
            KeyCol.Add("__paramCMPEML", __paramCMPEML);
            KeyCol.Add("__paramOriginal_CMPEML", __paramOriginal_CMPEML);
            KeyCol.Add("__paramCMPWA", __paramCMPWA);
            KeyCol.Add("__paramOriginal_CMPWA", __paramOriginal_CMPWA);
            KeyCol.Add("__paramDATAFID", __paramDATAFID);
            KeyCol.Add("__paramOriginal_DATAFID", __paramOriginal_DATAFID);

            // A row is updated only if all fifteen columns still equal the originals. If any one
            // of them, for example CMPZIP, no longer matches what the caller read, the row is not
            // changed.
            dbconnection.ExecuteNonQuery("CTL_TS_COMPANY_INFORMATION"," CMPNAME = __paramOriginal_CMPNAME   AND   ADDR1 = __paramOriginal_ADDR1   AND   ADDR2 = __paramOriginal_ADDR2   AND   CMPCITY = __paramOriginal_CMPCITY   AND   CMPSTAT = __paramOriginal_CMPSTAT   AND   CMPZIP = __paramOriginal_CMPZIP   AND   CMPPHN = __paramOriginal_CMPPHN   AND   ACTMTHD = __paramOriginal_ACTMTHD   AND   BTCHTOT = __paramOriginal_BTCHTOT   AND   SECID = __paramOriginal_SECID   AND   DFTYPE = __paramOriginal_DFTYPE   AND   CMPFAX = __paramOriginal_CMPFAX   AND   CMPEML = __paramOriginal_CMPEML   AND   CMPWA = __paramOriginal_CMPWA   AND   DATAFID = __paramOriginal_DATAFID ", KeyCol, SetCol, QueryType.Update, out recordsaffected);
		}
		// Procedure CTLCompanyInfo_INSERT
		/// <summary>
		/// Inserts a row to the table.
		/// </summary>		
		/// <param name="dbconnection">Data Connection</param>
		[StoredProcedureOriginalQuery("CREATE PROCEDURE CTLCompanyInfo_INSERT ( @CMPNAME System.String, @ADDR1 System.String, @ADDR2 System.String, @CMPCITY System.String, @CMPSTAT System.String, @CMPZIP System.String, @CMPPHN System.String, @ACTMTHD System.Int16, @BTCHTOT System.Boolean, @SECID System.String, @DFTYPE System.Int16, @CMPFAX System.String, @CMPEML System.String, @CMPWA System.String, @DATAFID System.String) AS INSERT INTO CTL_TS_COMPANY_INFORMATION (CMPNAME, ADDR1, ADDR2, CMPCITY, CMPSTAT, CMPZIP, CMPPHN, ACTMTHD, BTCHTOT, SECID, DFTYPE, CMPFAX, CMPEML, CMPWA, DATAFID) VALUES(@CMPNAME, @ADDR1, @ADDR2, @CMPCITY, @CMPSTAT, @CMPZIP, @CMPPHN, @ACTMTHD, @BTCHTOT, @SECID, @DFTYPE, @CMPFAX, @CMPEML, @CMPWA, @DATAFID)")]
		[StoredProcedureTableName("CTL_TS_COMPANY_INFORMATION")]
		
		public static void CTLCompanyInfo_INSERT(System.String __paramCMPNAME,System.String __paramADDR1,System.String __paramADDR2,System.String __paramCMPCITY,System.String __paramCMPSTAT,System.String __paramCMPZIP,System.String __paramCMPPHN,System.Int16 __paramACTMTHD,System.Boolean __paramBTCHTOT,System.String __paramSECID,System.Int16 __paramDFTYPE,System.String __paramCMPFAX,System.String __paramCMPEML,System.String __paramCMPWA,System.String __paramDATAFID, IDataBridge dbconnection, out int recordsaffected)
		{
			#region Argument Checking
			// Guard first, before the fifteen values are boxed into the Hashtables.
			if ( dbconnection == null ) throw new StoredProcedureException("Bad Connection");
			#endregion
            // This placeholder is replaced by the bridge's out assignment below.
            recordsaffected = 0;
			// New Routine
			Hashtable SetCol = new Hashtable();
            // ACTMTHD and DFTYPE are stored as boxed Int16 and BTCHTOT as a boxed Boolean. Each
            // value keeps the parameter's type when handed to the bridge.
            SetCol.Add("CMPNAME", __paramCMPNAME);
            SetCol.Add("ADDR1", __paramADDR1);
            SetCol.Add("ADDR2", __paramADDR2);
            SetCol.Add("CMPCITY", __paramCMPCITY);
            SetCol.Add("CMPSTAT", __paramCMPSTAT);
            SetCol.Add("CMPZIP", __paramCMPZIP);
            SetCol.Add("CMPPHN", __paramCMPPHN);
            SetCol.Add("ACTMTHD", __paramACTMTHD);
            SetCol.Add("BTCHTOT", __paramBTCHTOT);
            SetCol.Add("SECID", __paramSECID);
            SetCol.Add("DFTYPE", __paramDFTYPE);
            SetCol.Add("CMPFAX", __paramCMPFAX);
            SetCol.Add("CMPEML", __paramCMPEML);
            SetCol.Add("CMPWA", __paramCMPWA);
            SetCol.Add("DATAFID", __paramDATAFID);

			Hashtable KeyCol = new Hashtable();
            // This holds the same fifteen values under parameter-style keys. The insert's where
            // string is empty, so none of these keys is referenced by it.
            KeyCol.Add("__paramCMPNAME", __paramCMPNAME);
            KeyCol.Add("__paramADDR1", __paramADDR1);
            KeyCol.Add("__paramADDR2", __paramADDR2);
            KeyCol.Add("__paramCMPCITY", __paramCMPCITY);
            KeyCol.Add("__paramCMPSTAT", __paramCMPSTAT);
            KeyCol.Add("__paramCMPZIP", __paramCMPZIP);
            KeyCol.Add("__paramCMPPHN", __paramCMPPHN);
            KeyCol.Add("__paramACTMTHD", __paramACTMTHD);
            KeyCol.Add("__paramBTCHTOT", __paramBTCHTOT);
            KeyCol.Add("__paramSECID", __paramSECID);
            KeyCol.Add("__paramDFTYPE", __paramDFTYPE);
            KeyCol.Add("__paramCMPFAX", __paramCMPFAX);
            KeyCol.Add("__paramCMPEML", __paramCMPEML);
            KeyCol.Add("__paramCMPWA", __paramCMPWA);
            KeyCol.Add("__paramDATAFID", __paramDATAFID);

            // QueryType.Insert with an empty where string requests an insert built from SetCol's
            // column-to-value pairs.
            dbconnection.ExecuteNonQuery("CTL_TS_COMPANY_INFORMATION","", KeyCol, SetCol, QueryType.Insert, out recordsaffected);
		}
		// Procedure CTLCompanyInfo_DELETE
		/// <summary>
		/// Deletes a row from the table.
		/// </summary>		
		/// <param name="dbconnection">Data Connection</param>
		[StoredProcedureOriginalQuery("CREATE PROCEDURE CTLCompanyInfo_DELETE ( @Original_CMPNAME System.String, @Original_ADDR1 System.String, @Original_ADDR2 System.String, @Original_CMPCITY System.String, @Original_CMPSTAT System.String, @Original_CMPZIP System.String, @Original_CMPPHN System.String, @Original_ACTMTHD System.Int16, @Original_BTCHTOT System.Boolean, @Original_SECID System.String, @Original_DFTYPE System.Int16, @Original_CMPFAX System.String, @Original_CMPEML System.String, @Original_CMPWA System.String, @Original_DATAFID System.String) AS DELETE FROM CTL_TS_COMPANY_INFORMATION WHERE CMPNAME=@Original_CMPNAME and ADDR1=@Original_ADDR1 and ADDR2=@Original_ADDR2 and CMPCITY=@Original_CMPCITY and CMPSTAT=@Original_CMPSTAT and CMPZIP=@Original_CMPZIP and CMPPHN=@Original_CMPPHN and ACTMTHD=@Original_ACTMTHD and BTCHTOT=@Original_BTCHTOT and SECID=@Original_SECID and DFTYPE=@Original_DFTYPE and CMPFAX=@Original_CMPFAX and CMPEML=@Original_CMPEML and CMPWA=@Original_CMPWA and DATAFID=@Original_DATAFID")]
		[StoredProcedureTableName("CTL_TS_COMPANY_INFORMATION")]
		
		public static void CTLCompanyInfo_DELETE(System.String __paramOriginal_CMPNAME,System.String __paramOriginal_ADDR1,System.String __paramOriginal_ADDR2,System.String __paramOriginal_CMPCITY,System.String __paramOriginal_CMPSTAT,System.String __paramOriginal_CMPZIP,System.String __paramOriginal_CMPPHN,System.Int16 __paramOriginal_ACTMTHD,System.Boolean __paramOriginal_BTCHTOT,System.String __paramOriginal_SECID,System.Int16 __paramOriginal_DFTYPE,System.String __paramOriginal_CMPFAX,System.String __paramOriginal_CMPEML,System.String __paramOriginal_CMPWA,System.String __paramOriginal_DATAFID, IDataBridge dbconnection, out int recordsaffected)
		{

			#region Argument Checking
			// Guard first; recordsaffected is set only after the keys are built.
			if ( dbconnection == null ) throw new StoredProcedureException("Bad Connection");
			#endregion
			// New Routine
			Hashtable KeyCol = new Hashtable();
            // Only the fifteen Original_ values are needed to locate rows. Each key is spelled as
            // it appears in the where text below.
            KeyCol.Add("__paramOriginal_CMPNAME", __paramOriginal_CMPNAME);
            KeyCol.Add("__paramOriginal_ADDR1", __paramOriginal_ADDR1);
            KeyCol.Add("__paramOriginal_ADDR2", __paramOriginal_ADDR2);
            KeyCol.Add("__paramOriginal_CMPCITY", __paramOriginal_CMPCITY);
            KeyCol.Add("__paramOriginal_CMPSTAT", __paramOriginal_CMPSTAT);
            KeyCol.Add("__paramOriginal_CMPZIP", __paramOriginal_CMPZIP);
            KeyCol.Add("__paramOriginal_CMPPHN", __paramOriginal_CMPPHN);
            KeyCol.Add("__paramOriginal_ACTMTHD", __paramOriginal_ACTMTHD);
            KeyCol.Add("__paramOriginal_BTCHTOT", __paramOriginal_BTCHTOT);
            KeyCol.Add("__paramOriginal_SECID", __paramOriginal_SECID);
            KeyCol.Add("__paramOriginal_DFTYPE", __paramOriginal_DFTYPE);
            KeyCol.Add("__paramOriginal_CMPFAX", __paramOriginal_CMPFAX);
            KeyCol.Add("__paramOriginal_CMPEML", __paramOriginal_CMPEML);
            KeyCol.Add("__paramOriginal_CMPWA", __paramOriginal_CMPWA);
            KeyCol.Add("__paramOriginal_DATAFID", __paramOriginal_DATAFID);

            // This placeholder is overwritten by the out argument of the call that follows.
            recordsaffected = 0;
            // SetCol is null because nothing is written. Every row matching all fifteen original
            // values is deleted, so identical duplicate rows go together.
            dbconnection.ExecuteNonQuery("CTL_TS_COMPANY_INFORMATION", " CMPNAME = __paramOriginal_CMPNAME   AND   ADDR1 = __paramOriginal_ADDR1   AND   ADDR2 = __paramOriginal_ADDR2   AND   CMPCITY = __paramOriginal_CMPCITY   AND   CMPSTAT = __paramOriginal_CMPSTAT   AND   CMPZIP = __paramOriginal_CMPZIP   AND   CMPPHN = __paramOriginal_CMPPHN   AND   ACTMTHD = __paramOriginal_ACTMTHD   AND   BTCHTOT = __paramOriginal_BTCHTOT   AND   SECID = __paramOriginal_SECID   AND   DFTYPE = __paramOriginal_DFTYPE   AND   CMPFAX = __paramOriginal_CMPFAX   AND   CMPEML = __paramOriginal_CMPEML   AND   CMPWA = __paramOriginal_CMPWA   AND   DATAFID = __paramOriginal_DATAFID ", KeyCol, null, QueryType.Delete, out recordsaffected);
		}
		
		// Procedure CTLFileLocations
		/// <summary>
		/// Get a list of File Locations.
		/// </summary>
		/// <param name="dbconnection">Data Connection</param>
		[StoredProcedureOriginalQuery("CREATE PROCEDURE CTLFileLocations () AS SELECT * FROM CTL_TS_FILE_LOCATIONS")]
		[StoredProcedureColumns(new String[]{"*"})]
		[StoredProcedureTableName("CTL_TS_FILE_LOCATIONS")]
		public static System.Data.DataSet CTLFileLocations(IDataBridge dbconnection, out int recordsaffected)
		{
			#region Argument Checking
			// Same null-connection guard as the other reads.
			if ( dbconnection == null ) throw new StoredProcedureException("Bad Connection");
			#endregion
			// A fresh DataSet is returned with the single fetched table as Tables[0].
			DataSet ReturnSet = new DataSet();
			
			#region Column Names
			// Unlike the other two reads, this column list is left empty, while the
			// StoredProcedureColumns attribute and the original query both use "*".
			StringCollection ColumnNames = new StringCollection();
			#endregion
			
			#region Filter/Order By Table
			// New Routine
			Hashtable Filter = new Hashtable();
			// Empty filter, order and expression tables mirror the original query's SELECT with no
			// conditions.
			Hashtable OrderBy = new Hashtable();
			Hashtable isFieldExpression = new Hashtable();
			#endregion
			DataTable ReturnTable = null;
            // This remains 0 when no table is returned.
            recordsaffected = 0;
			// Do the scan
			ReturnTable = dbconnection.ExecuteScan("CTL_TS_FILE_LOCATIONS","", Filter, OrderBy, ColumnNames, isFieldExpression, LockAction.NoLock);
			// add table to dataset
			ReturnSet.Tables.Add(ReturnTable);						
			// Sort (if exists) and set profile						
			if(ReturnTable!=null) 
			{
				// Clearing the sort keeps rows in table order, as in the other reads.
				ReturnSet.Tables[0].DefaultView.Sort="";
				// The count is the number of rows fetched; four location rows report 4.
				recordsaffected = ReturnSet.Tables[0].Rows.Count;
			}
			return ReturnSet;
		}
		// Procedure CTLFileLocations_UPDATE
		/// <summary>
		/// Updates a row on the table.
		/// </summary>
		/// <param name="dbconnection">Data Connection</param>
		[StoredProcedureOriginalQuery("CREATE PROCEDURE CTLFileLocations_UPDATE (@FILEABR System.String, @Original_FILEABR System.String, @FILECOD System.UInt16, @Original_FILECOD System.UInt16, @ASKNAME System.Boolean, @Original_ASKNAME System.Boolean, @DATAPTH System.String, @Original_DATAPTH System.String) AS UPDATE CTL_TS_FILE_LOCATIONS SET  FILEABR=@FILEABR, FILECOD=@FILECOD, ASKNAME=@ASKNAME, DATAPTH=@DATAPTH WHERE FILEABR=@Original_FILEABR and FILECOD=@Original_FILECOD and ASKNAME=@Original_ASKNAME and DATAPTH=@Original_DATAPTH")]
		[StoredProcedureTableName("CTL_TS_FILE_LOCATIONS")]
		public static void CTLFileLocations_UPDATE(System.String __paramFILEABR,System.String __paramOriginal_FILEABR,System.UInt16 __paramFILECOD,System.UInt16 __paramOriginal_FILECOD,System.Boolean __paramASKNAME,System.Boolean __paramOriginal_ASKNAME,System.String __paramDATAPTH,System.String __paramOriginal_DATAPTH, IDataBridge dbconnection, out int recordsaffected)
		{
			#region Argument Checking
			// Guard first, before any of the eight keyed values are stored.
			if ( dbconnection == null ) throw new StoredProcedureException("Bad Connection");
			#endregion
            // This placeholder is replaced by the out assignment in ExecuteNonQuery.
            recordsaffected = 0;
			// New Routine
			Hashtable SetCol = new Hashtable();
            // FILECOD is a UInt16 here, unlike the Int16 columns in the other tables, and it is
            // boxed with that type.
            SetCol.Add("FILEABR", __paramFILEABR);
            SetCol.Add("FILECOD", __paramFILECOD);
            SetCol.Add("ASKNAME", __paramASKNAME);
            SetCol.Add("DATAPTH", __paramDATAPTH);

			Hashtable KeyCol = new Hashtable();
            // KeyCol holds the four new values and the four Original_ values, eight entries in
            // all. The where text below references only the Original_ keys.
            KeyCol.Add("__paramFILEABR", __paramFILEABR);
            KeyCol.Add("__paramOriginal_FILEABR", __paramOriginal_FILEABR);
            KeyCol.Add("__paramFILECOD", __paramFILECOD);
            KeyCol.Add("__paramOriginal_FILECOD", __paramOriginal_FILECOD);
            KeyCol.Add("__paramASKNAME", __paramASKNAME);
            KeyCol.Add("__paramOriginal_ASKNAME", __paramOriginal_ASKNAME);
            KeyCol.Add("__paramDATAPTH", __paramDATAPTH);
            KeyCol.Add("__paramOriginal_DATAPTH", __paramOriginal_DATAPTH);

            // The row must still hold all four original values to be updated. For example, if
            // DATAPTH changed since it was read, the comparison fails and that row is left
            // unchanged.
            dbconnection.ExecuteNonQuery("CTL_TS_FILE_LOCATIONS"," FILEABR = __paramOriginal_FILEABR   AND   FILECOD = __paramOriginal_FILECOD   AND   ASKNAME = __paramOriginal_ASKNAME   AND   DATAPTH = __paramOriginal_DATAPTH ", KeyCol, SetCol, QueryType.Update, out recordsaffected);
		}
		// Procedure CTLFileLocations_INSERT
		/// <summary>
		/// Inserts a row to the table.
		/// </summary>		
		/// <param name="dbconnection">Data Connection</param>
		[StoredProcedureOriginalQuery("CREATE PROCEDURE CTLFileLocations_INSERT (@FILEABR System.String, @FILECOD System.UInt16, @ASKNAME System.Boolean, @DATAPTH System.String) AS INSERT INTO CTL_TS_FILE_LOCATIONS (FILEABR, FILECOD, ASKNAME, DATAPTH) VALUES(@FILEABR, @FILECOD, @ASKNAME, @DATAPTH)")]
		[StoredProcedureTableName("CTL_TS_FILE_LOCATIONS")]
		
		public static void CTLFileLocations_INSERT(System.String __paramFILEABR,System.UInt16 __paramFILECOD,System.Boolean __paramASKNAME,System.String __paramDATAPTH, IDataBridge dbconnection, out int recordsaffected)
		{
			#region Argument Checking
			// Guard first, as in every method of this class.
			if ( dbconnection == null ) throw new StoredProcedureException("Bad Connection");
			#endregion
            // This placeholder is overwritten by the bridge's out argument.
            recordsaffected = 0;
			// New Routine
			Hashtable SetCol = new Hashtable();
            // SetCol maps the four column names to the values for the new row; a repeated key
            // would make Add throw.
            SetCol.Add("FILEABR", __paramFILEABR);
            SetCol.Add("FILECOD", __paramFILECOD);
            SetCol.Add("ASKNAME", __paramASKNAME);
            SetCol.Add("DATAPTH", __paramDATAPTH);

			Hashtable KeyCol = new Hashtable();
            // The same four values are stored under parameter-style names and are not referenced,
            // because the where string is empty.
            KeyCol.Add("__paramFILEABR", __paramFILEABR);
            KeyCol.Add("__paramFILECOD", __paramFILECOD);
            KeyCol.Add("__paramASKNAME", __paramASKNAME);
            KeyCol.Add("__paramDATAPTH", __paramDATAPTH);

            // QueryType.Insert with an empty where string requests an insert built from SetCol.
            dbconnection.ExecuteNonQuery("CTL_TS_FILE_LOCATIONS","", KeyCol, SetCol, QueryType.Insert, out recordsaffected);
		}
		// Procedure CTLFileLocations_DELETE
		/// <summary>
		/// Deletes a row from the table.
		/// </summary>		
		/// <param name="dbconnection">Data Connection</param>
		[StoredProcedureOriginalQuery("CREATE PROCEDURE CTLFileLocations_DELETE (@Original_FILEABR System.String, @Original_FILECOD System.UInt16, @Original_ASKNAME System.Boolean, @Original_DATAPTH System.String) AS DELETE FROM CTL_TS_FILE_LOCATIONS WHERE FILEABR=@Original_FILEABR and FILECOD=@Original_FILECOD and ASKNAME=@Original_ASKNAME and DATAPTH=@Original_DATAPTH")]
		[StoredProcedureTableName("CTL_TS_FILE_LOCATIONS")]
		
		public static void CTLFileLocations_DELETE(System.String __paramOriginal_FILEABR,System.UInt16 __paramOriginal_FILECOD,System.Boolean __paramOriginal_ASKNAME,System.String __paramOriginal_DATAPTH, IDataBridge dbconnection, out int recordsaffected)
		{

			#region Argument Checking
			// Guard first, before the keys are built.
			if ( dbconnection == null ) throw new StoredProcedureException("Bad Connection");
			#endregion
			// New Routine
			Hashtable KeyCol = new Hashtable();
            // The four Original_ values identify the rows to delete, keyed exactly as the where
            // text names them.
            KeyCol.Add("__paramOriginal_FILEABR", __paramOriginal_FILEABR);
            KeyCol.Add("__paramOriginal_FILECOD", __paramOriginal_FILECOD);
            KeyCol.Add("__paramOriginal_ASKNAME", __paramOriginal_ASKNAME);
            KeyCol.Add("__paramOriginal_DATAPTH", __paramOriginal_DATAPTH);

            // This placeholder is replaced by the out argument below.
            recordsaffected = 0;
            // SetCol is null for a delete. Every row whose four columns equal the originals is
            // removed, so two identical location rows would both go.
            dbconnection.ExecuteNonQuery("CTL_TS_FILE_LOCATIONS", " FILEABR = __paramOriginal_FILEABR   AND   FILECOD = __paramOriginal_FILECOD   AND   ASKNAME = __paramOriginal_ASKNAME   AND   DATAPTH = __paramOriginal_DATAPTH ", KeyCol, null, QueryType.Delete, out recordsaffected);
		}
	}
}
