/*
 * Reads and writes rows of two formatting control tables, CTL_TS_SECTIONS and CTL_TS_CUSTOM_LISTS,
 * through an IDataBridge the caller passes in. There is one static method per SQL statement named
 * in the attached attributes. The read methods build a column list and a map from physical to
 * output column names, run an unsorted, unfiltered, unlocked ExecuteScan, and return the scanned
 * table inside a DataSet. The write methods put the values to store into one Hashtable and the
 * named parameters into another, then hand a textual match clause and a QueryType to
 * ExecuteNonQuery. Updates and deletes find their row by comparing every column with the value it
 * had when read, so callers must supply all prior values, not just a key. Nothing is kept between
 * calls, and each method reports its row count through its out parameter.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Data;

using Sage.Data.CRE;

namespace Sage.Business.CRE
{
	/// <summary>
	/// Holds no fields, and every member is static, so each call works only on the connection and
	/// values given to it. The attributes on each method record its table, its columns and the
	/// equivalent SQL text; the method bodies never read them.
	/// </summary>
	public class FormattingServiceSP
	{
		#region spSections
		/// <summary>
		/// Returns every row of CTL_TS_SECTIONS as Tables[0] of a new DataSet, with the nine
		/// columns renamed for output, for example CNDESC as Description and CNTRJ as RightJustify.
		/// recordsaffected is set to the number of rows read.
		/// </summary>
		[ StoredProcedureOriginalQuery("CREATE PROCEDURE spSections() AS SELECT FLDCODE AS FieldCode, SECTION AS Section, CNDESC  AS Description, CSTYPE  AS Type, CSLEN   AS Length, CNPUNCT AS Punctuation, CNTDEC  AS Decimal, CNTRJ   AS RightJustify, CNTCAP  AS Capitals FROM CTL_TS_SECTIONS")]
		[StoredProcedureColumnsAttribute(new String[] {"FLDCODE", @"SECTION", @"CNDESC", @"CSTYPE", @"CSLEN", @"CNPUNCT", @"CNTDEC", @"CNTRJ", @"CNTCAP"})]
		[StoredProcedureTableName("CTL_TS_SECTIONS")]
		public static DataSet spSections(Sage.Data.CRE.IDataBridge dbconnection, out int recordsaffected)
		{
			// Bad connection
			if (null == dbconnection)
			{
				// A null bridge is rejected before anything is built, so recordsaffected is never
				// assigned on this path and callers see only the exception.
				throw new StoredProcedureException("Bad Connection");
			}

			// create the dataset to hold the results
			DataSet resultset = new DataSet();

			// We are scanning the table, so we want all the columns
			StringCollection columns = new StringCollection();
			// FieldCode
			columns.Add("FLDCODE");
			// Section
			columns.Add("SECTION");
			// Description
			columns.Add("CNDESC");
			// Type
			columns.Add("CSTYPE");
			// Length
			columns.Add("CSLEN");
			// Punctuation
			columns.Add("CNPUNCT");
			// Decimal
			columns.Add("CNTDEC");
			// RightJustify
			columns.Add("CNTRJ");
			// Capitals
			columns.Add("CNTCAP");

			// We do not want sorting, so pass an empty Hashtable
			Hashtable sortColumns = new Hashtable();

			// We do not want filtering, so pass an empty Hashtable
			Hashtable filterColumns = new Hashtable();
			
			// We want to map columns for output, so build the correct hashtable
			Hashtable columnnames = new Hashtable();
			// Keys are the physical names from columns and values are the output names, one entry
			// for each of the nine columns. Hashtable.Add throws on a repeated key, so each
			// physical name may appear only once here.
			columnnames.Add("CNDESC", "Description");
			columnnames.Add("CNTRJ", "RightJustify");
			columnnames.Add("CSLEN", "Length");
			columnnames.Add("SECTION", "Section");
			columnnames.Add("CSTYPE", "Type");
			columnnames.Add("FLDCODE", "FieldCode");
			columnnames.Add("CNTCAP", "Capitals");
			columnnames.Add("CNTDEC", "Decimal");
			columnnames.Add("CNPUNCT", "Punctuation");
			// Set results to 0, ExecuteScan does not currently set this
			
			recordsaffected = 0;

			// execute the query
			DataTable table = null;
			// The call passes the table name, an empty string, the empty sort and filter tables,
			// the column list and the rename map. LockAction.NoLock asks the bridge to read
			// without locking the table.
			table = dbconnection.ExecuteScan("CTL_TS_SECTIONS", "", sortColumns, filterColumns, columns, columnnames, LockAction.NoLock);

			// add the table to the dataset
			resultset.Tables.Add(table);
			// A row count is taken only when a table came back; otherwise recordsaffected keeps
			// the 0 set above.
			if (table != null) // we found results
			{
				// Clearing the sort makes DefaultView list rows in the order the table holds them,
				// which is the order the scan returned them.
				resultset.Tables[0].DefaultView.Sort = "";
				// Counts every row in the table, so a scan that returns 12 sections sets
				// recordsaffected to 12.
				recordsaffected = resultset.Tables[0].Rows.Count;
			}
			
			// return the results

			return resultset;
		}
		#endregion
		#region spSections_UPDATE
		/// <summary>
		/// Rewrites all nine columns of one CTL_TS_SECTIONS row. Each column comes as a pair: the
		/// new value and the Original_ value the caller last read. The row matched is the one whose
		/// nine columns equal all the Original_ values, so if another writer has changed any column
		/// since the read, the clause no longer matches that row.
		/// </summary>
		[StoredProcedureTableName("CTL_TS_SECTIONS")]
		[ StoredProcedureOriginalQuery("CREATE PROCEDURE spSections_UPDATE( @FLDCODE          System.UInt16, @Original_FLDCODE System.UInt16, @SECTION          System.UInt16, @Original_SECTION System.UInt16, @CNDESC           System.String, @Original_CNDESC  System.String, @CSTYPE           System.UInt16, @Original_CSTYPE  System.UInt16, @CSLEN            System.UInt16, @Original_CSLEN   System.UInt16, @CNPUNCT          System.String, @Original_CNPUNCT System.String, @CNTDEC           System.String, @Original_CNTDEC  System.String, @CNTRJ            System.Boolean, @Original_CNTRJ   System.Boolean, @CNTCAP           System.Boolean, @Original_CNTCAP  System.Boolean) AS UPDATE CTL_TS_SECTIONS SET FLDCODE=@FLDCODE, SECTION=@SECTION, CNDESC =@CNDESC, CSTYPE =@CSTYPE, CSLEN  =@CSLEN, CNPUNCT=@CNPUNCT, CNTDEC =@CNTDEC, CNTRJ  =@CNTRJ, CNTCAP =@CNTCAP WHERE FLDCODE=@Original_FLDCODE AND SECTION=@Original_SECTION AND CNDESC =@Original_CNDESC  AND CSTYPE =@Original_CSTYPE  AND CSLEN  =@Original_CSLEN   AND CNPUNCT=@Original_CNPUNCT AND CNTDEC =@Original_CNTDEC  AND CNTRJ  =@Original_CNTRJ   AND CNTCAP =@Original_CNTCAP")]
		public static void spSections_UPDATE(UInt16 __paramFLDCODE, UInt16 __paramOriginal_FLDCODE, UInt16 __paramSECTION, UInt16 __paramOriginal_SECTION, System.String __paramCNDESC, System.String __paramOriginal_CNDESC, UInt16 __paramCSTYPE, UInt16 __paramOriginal_CSTYPE, UInt16 __paramCSLEN, UInt16 __paramOriginal_CSLEN, System.String __paramCNPUNCT, System.String __paramOriginal_CNPUNCT, System.String __paramCNTDEC, System.String __paramOriginal_CNTDEC, System.Boolean __paramCNTRJ, System.Boolean __paramOriginal_CNTRJ, System.Boolean __paramCNTCAP, System.Boolean __paramOriginal_CNTCAP, Sage.Data.CRE.IDataBridge dbconnection, out int recordsaffected)
		{
			// Bad connection
			if (null == dbconnection)
			{
				// Uses the same guard as the read methods, so nothing reaches the bridge when the
				// connection is null.
				throw new StoredProcedureException("Bad Connection");
			}

			// set recordsaffected
			recordsaffected = 0;

			// create a new hashtable for SET fields
			Hashtable setFields = new Hashtable();

            // add the parameters to the hashtable
            setFields.Add("FLDCODE", __paramFLDCODE);
            // All nine columns are written, FLDCODE included, even when only one of them changed.
            // Passing a new value equal to its Original_ value leaves that column as it was. The
            // UInt16 parameters limit FLDCODE, SECTION, CSTYPE and CSLEN to 0 through 65535.
            setFields.Add("SECTION", __paramSECTION);
            setFields.Add("CNDESC", __paramCNDESC);
            setFields.Add("CSTYPE", __paramCSTYPE);
            setFields.Add("CSLEN", __paramCSLEN);
            setFields.Add("CNPUNCT", __paramCNPUNCT);
            setFields.Add("CNTDEC", __paramCNTDEC);
            setFields.Add("CNTRJ", __paramCNTRJ);
            setFields.Add("CNTCAP", __paramCNTCAP);

            // create a new hashtable for the WHERE fields
            Hashtable whereFields = new Hashtable();

            // add the WHERE parameters
            whereFields.Add("__paramFLDCODE", __paramFLDCODE);
            // whereFields is keyed by parameter name, not column name, and holds both the new and
            // the Original_ values. Only the __paramOriginal_ keys are named in the clause below,
            // so the new-value entries travel with it but are not referred to.
            whereFields.Add("__paramOriginal_FLDCODE", __paramOriginal_FLDCODE);
            whereFields.Add("__paramSECTION", __paramSECTION);
            whereFields.Add("__paramOriginal_SECTION", __paramOriginal_SECTION);
            whereFields.Add("__paramCNDESC", __paramCNDESC);
            whereFields.Add("__paramOriginal_CNDESC", __paramOriginal_CNDESC);
            whereFields.Add("__paramCSTYPE", __paramCSTYPE);
            whereFields.Add("__paramOriginal_CSTYPE", __paramOriginal_CSTYPE);
            whereFields.Add("__paramCSLEN", __paramCSLEN);
            whereFields.Add("__paramOriginal_CSLEN", __paramOriginal_CSLEN);
            whereFields.Add("__paramCNPUNCT", __paramCNPUNCT);
            whereFields.Add("__paramOriginal_CNPUNCT", __paramOriginal_CNPUNCT);
            whereFields.Add("__paramCNTDEC", __paramCNTDEC);
            whereFields.Add("__paramOriginal_CNTDEC", __paramOriginal_CNTDEC);
            whereFields.Add("__paramCNTRJ", __paramCNTRJ);
            whereFields.Add("__paramOriginal_CNTRJ", __paramOriginal_CNTRJ);
            whereFields.Add("__paramCNTCAP", __paramCNTCAP);
            whereFields.Add("__paramOriginal_CNTCAP", __paramOriginal_CNTCAP);
            
			// The clause names each parameter by its exact whereFields key, with no @ prefix, and
			// joins the nine comparisons with AND. When editing, keep every token identical to its
			// key. The clause text stays fixed and only the values change from call to call.
			// ExecuteNonQuery assigns recordsaffected through its own out parameter, replacing the
			// 0 set earlier.
			dbconnection.ExecuteNonQuery("CTL_TS_SECTIONS", " FLDCODE = __paramOriginal_FLDCODE"
                                                            + "   AND"
                                                            + "   SECTION = __paramOriginal_SECTION"
                                                            + "   AND"
                                                            + "   CNDESC = __paramOriginal_CNDESC"
                                                            + "   AND"
                                                            + "   CSTYPE = __paramOriginal_CSTYPE"
                                                            + "   AND"
                                                            + "   CSLEN = __paramOriginal_CSLEN"
                                                            + "   AND"
                                                            + "   CNPUNCT = __paramOriginal_CNPUNCT"
                                                            + "   AND"
                                                            + "   CNTDEC = __paramOriginal_CNTDEC"
                                                            + "   AND"
                                                            + "   CNTRJ = __paramOriginal_CNTRJ"
                                                            + "   AND"
                                                            + "   CNTCAP = __paramOriginal_CNTCAP ", whereFields, setFields, QueryType.Update, out recordsaffected);
		}
		#endregion
		#region spSections_INSERT
		// The original SCA query that was converted:
		// 
		//CREATE PROCEDURE spSections_INSERT(
		//	@FLDCODE System.UInt16,
		//	@SECTION System.UInt16,
		//	@CNDESC  System.String,
		//	@CSTYPE  System.UInt16,
		//	@CSLEN   System.UInt16,
		//	@CNPUNCT System.String,
		//	@CNTDEC  System.String,
		//	@CNTRJ   System.Boolean,
		//	@CNTCAP  System.Boolean)
		//AS INSERT INTO CTL_TS_SECTIONS (
		//	FLDCODE, SECTION, CNDESC, CSTYPE, CSLEN, CNPUNCT, CNTDEC, CNTRJ, CNTCAP)
		//	VALUES(
		//	@FLDCODE, @SECTION, @CNDESC, @CSTYPE, @CSLEN, @CNPUNCT, @CNTDEC, @CNTRJ, @CNTCAP)
		[StoredProcedureTableName("CTL_TS_SECTIONS")]
		[ StoredProcedureOriginalQuery("CREATE PROCEDURE spSections_INSERT( @FLDCODE System.UInt16, @SECTION System.UInt16, @CNDESC  System.String, @CSTYPE  System.UInt16, @CSLEN   System.UInt16, @CNPUNCT System.String, @CNTDEC  System.String, @CNTRJ   System.Boolean, @CNTCAP  System.Boolean) AS INSERT INTO CTL_TS_SECTIONS ( FLDCODE, SECTION, CNDESC, CSTYPE, CSLEN, CNPUNCT, CNTDEC, CNTRJ, CNTCAP) VALUES( @FLDCODE, @SECTION, @CNDESC, @CSTYPE, @CSLEN, @CNPUNCT, @CNTDEC, @CNTRJ, @CNTCAP)")]
		public static void spSections_INSERT(UInt16 __paramFLDCODE, UInt16 __paramSECTION, System.String __paramCNDESC, UInt16 __paramCSTYPE, UInt16 __paramCSLEN, System.String __paramCNPUNCT, System.String __paramCNTDEC, System.Boolean __paramCNTRJ, System.Boolean __paramCNTCAP, Sage.Data.CRE.IDataBridge dbconnection, out int recordsaffected)
		{
			// Bad connection
			if (null == dbconnection)
			{
				// A null connection is refused here just as in the update, before any value is
				// packed.
				throw new StoredProcedureException("Bad Connection");
			}

			// set recordsaffected
			recordsaffected = 0;

			// create a new hashtable for SET fields
			Hashtable setFields = new Hashtable();

            // add the parameters to the hashtable
            setFields.Add("FLDCODE", __paramFLDCODE);
            // Adds a new CTL_TS_SECTIONS row. setFields names each of the nine columns, starting
            // with FLDCODE above, with the value to store.
            setFields.Add("SECTION", __paramSECTION);
            setFields.Add("CNDESC", __paramCNDESC);
            setFields.Add("CSTYPE", __paramCSTYPE);
            setFields.Add("CSLEN", __paramCSLEN);
            setFields.Add("CNPUNCT", __paramCNPUNCT);
            setFields.Add("CNTDEC", __paramCNTDEC);
            setFields.Add("CNTRJ", __paramCNTRJ);
            setFields.Add("CNTCAP", __paramCNTCAP);

            // create a new hashtable for the WHERE fields
            Hashtable whereFields = new Hashtable();

            // add the WHERE parameters
            whereFields.Add("__paramFLDCODE", __paramFLDCODE);
            // For an insert, whereFields carries the same nine values keyed by parameter name,
            // matching the @ parameters of the SQL text. The empty clause below refers to none of
            // them.
            whereFields.Add("__paramSECTION", __paramSECTION);
            whereFields.Add("__paramCNDESC", __paramCNDESC);
            whereFields.Add("__paramCSTYPE", __paramCSTYPE);
            whereFields.Add("__paramCSLEN", __paramCSLEN);
            whereFields.Add("__paramCNPUNCT", __paramCNPUNCT);
            whereFields.Add("__paramCNTDEC", __paramCNTDEC);
            whereFields.Add("__paramCNTRJ", __paramCNTRJ);
            whereFields.Add("__paramCNTCAP", __paramCNTCAP);
            
			// An empty clause is passed because an insert matches no existing row.
			// QueryType.Insert selects the insert path, which uses setFields for the stored
			// values.
			dbconnection.ExecuteNonQuery("CTL_TS_SECTIONS", "", whereFields, setFields, QueryType.Insert, out recordsaffected);
		}
		#endregion
		#region spSections_DELETE
		/// <summary>
		/// Removes the CTL_TS_SECTIONS row whose nine columns all equal the given values, so the
		/// caller must pass every column as last read, not only FLDCODE and SECTION.
		/// </summary>
		[StoredProcedureTableName("CTL_TS_SECTIONS")]
		[ StoredProcedureOriginalQuery("CREATE PROCEDURE spSections_DELETE ( @Original_FLDCODE System.UInt16, @Original_SECTION System.UInt16, @Original_CNDESC  System.String, @Original_CSTYPE  System.UInt16, @Original_CSLEN   System.UInt16, @Original_CNPUNCT System.String, @Original_CNTDEC  System.String, @Original_CNTRJ   System.Boolean, @Original_CNTCAP  System.Boolean) AS DELETE FROM CTL_TS_SECTIONS WHERE FLDCODE=@Original_FLDCODE AND SECTION=@Original_SECTION AND CNDESC =@Original_CNDESC  AND CSTYPE =@Original_CSTYPE  AND CSLEN  =@Original_CSLEN   AND CNPUNCT=@Original_CNPUNCT AND CNTDEC =@Original_CNTDEC  AND CNTRJ  =@Original_CNTRJ   AND CNTCAP =@Original_CNTCAP")]
		public static void spSections_DELETE(UInt16 __paramOriginal_FLDCODE, UInt16 __paramOriginal_SECTION, System.String __paramOriginal_CNDESC, UInt16 __paramOriginal_CSTYPE, UInt16 __paramOriginal_CSLEN, System.String __paramOriginal_CNPUNCT, System.String __paramOriginal_CNTDEC, System.Boolean __paramOriginal_CNTRJ, System.Boolean __paramOriginal_CNTCAP, Sage.Data.CRE.IDataBridge dbconnection, out int recordsaffected)
		{
			// Bad connection
			if (null == dbconnection)
			{
				// The connection check comes first here too, so a null bridge never reaches the
				// hashtable work below.
				throw new StoredProcedureException("Bad Connection");
			}

			// create a new hashtable for the WHERE fields
			Hashtable whereFields = new Hashtable();

            // add the WHERE parameters
            whereFields.Add("__paramOriginal_FLDCODE", __paramOriginal_FLDCODE);
            // Only Original_ values exist for a delete, one for each column, each keyed by the
            // same name its token uses in the clause.
            whereFields.Add("__paramOriginal_SECTION", __paramOriginal_SECTION);
            whereFields.Add("__paramOriginal_CNDESC", __paramOriginal_CNDESC);
            whereFields.Add("__paramOriginal_CSTYPE", __paramOriginal_CSTYPE);
            whereFields.Add("__paramOriginal_CSLEN", __paramOriginal_CSLEN);
            whereFields.Add("__paramOriginal_CNPUNCT", __paramOriginal_CNPUNCT);
            whereFields.Add("__paramOriginal_CNTDEC", __paramOriginal_CNTDEC);
            whereFields.Add("__paramOriginal_CNTRJ", __paramOriginal_CNTRJ);
            whereFields.Add("__paramOriginal_CNTCAP", __paramOriginal_CNTCAP);
            
			// set recordsaffected
			recordsaffected = 0;
			
			// The match clause is the same one spSections_UPDATE uses. setFields is null because a
			// delete writes no column values.
			dbconnection.ExecuteNonQuery("CTL_TS_SECTIONS", " FLDCODE = __paramOriginal_FLDCODE"
                                                            + "   AND"
                                                            + "   SECTION = __paramOriginal_SECTION"
                                                            + "   AND"
                                                            + "   CNDESC = __paramOriginal_CNDESC"
                                                            + "   AND"
                                                            + "   CSTYPE = __paramOriginal_CSTYPE"
                                                            + "   AND"
                                                            + "   CSLEN = __paramOriginal_CSLEN"
                                                            + "   AND"
                                                            + "   CNPUNCT = __paramOriginal_CNPUNCT"
                                                            + "   AND"
                                                            + "   CNTDEC = __paramOriginal_CNTDEC"
                                                            + "   AND"
                                                            + "   CNTRJ = __paramOriginal_CNTRJ"
                                                            + "   AND"
                                                            + "   CNTCAP = __paramOriginal_CNTCAP ", whereFields, null, QueryType.Delete, out recordsaffected);
		}
		#endregion
		#region spCustomLists
		/// <summary>
		/// Returns every row of CTL_TS_CUSTOM_LISTS with its four columns renamed, so LSTIDX
		/// becomes Id and LSTDEF becomes Default, following the same steps as spSections. This
		/// table's field code column is spelled FLDCOD, not FLDCODE as in CTL_TS_SECTIONS.
		/// </summary>
		[ StoredProcedureOriginalQuery("CREATE PROCEDURE spCustomLists() AS SELECT FLDCOD   AS FieldCode, LSTIDX   AS Id, LSTITEM  AS Description, LSTDEF   AS Default FROM CTL_TS_CUSTOM_LISTS")]
		[StoredProcedureColumnsAttribute(new String[] {"FLDCOD", @"LSTIDX", @"LSTITEM", @"LSTDEF"})]
		[StoredProcedureTableName("CTL_TS_CUSTOM_LISTS")]
		public static DataSet spCustomLists(Sage.Data.CRE.IDataBridge dbconnection, out int recordsaffected)
		{
			// Bad connection
			if (null == dbconnection)
			{
				// Same null-connection guard as spSections, raised before the DataSet is created.
				throw new StoredProcedureException("Bad Connection");
			}

			// create the dataset to hold the results
			DataSet resultset = new DataSet();

			// We are scanning the table, so we want all the columns
			StringCollection columns = new StringCollection();
			// FieldCode
			columns.Add("FLDCOD");
			// Id
			columns.Add("LSTIDX");
			// Description
			columns.Add("LSTITEM");
			// Default
			columns.Add("LSTDEF");

			// We do not want sorting, so pass an empty Hashtable
			Hashtable sortColumns = new Hashtable();

			// We do not want filtering, so pass an empty Hashtable
			Hashtable filterColumns = new Hashtable();
			
			// We want to map columns for output, so build the correct hashtable
			Hashtable columnnames = new Hashtable();
			// The four keys match the four names in columns one for one, and each output name
			// appears once.
			columnnames.Add("LSTIDX", "Id");
			columnnames.Add("LSTDEF", "Default");
			columnnames.Add("FLDCOD", "FieldCode");
			columnnames.Add("LSTITEM", "Description");
			
			// Set results to 0, ExecuteScan does not currently set this
			
			recordsaffected = 0;

			// execute the query
			DataTable table = null;
			// Scans the whole list table with no sort, no filter and no lock, exactly as
			// spSections scans its table.
			table = dbconnection.ExecuteScan("CTL_TS_CUSTOM_LISTS", "", sortColumns, filterColumns, columns, columnnames, LockAction.NoLock);

			// add the table to the dataset
			resultset.Tables.Add(table);
			// As in spSections, recordsaffected becomes the row count of the returned table and
			// stays 0 when no table comes back.
			if (table != null) // we found results
			{
				// Clearing the view's sort keeps DefaultView in the order the scan returned the
				// rows.
				resultset.Tables[0].DefaultView.Sort = "";
				recordsaffected = resultset.Tables[0].Rows.Count;
			}
			
			// return the results

			return resultset;
		}
		#endregion
		#region spCustomLists_UPDATE
		/// <summary>
		/// Rewrites one list entry, found by all four of its prior values. LSTIDX is a UInt32 while
		/// FLDCOD is a UInt16, so they accept 0 to 4294967295 and 0 to 65535 respectively.
		/// </summary>
		[StoredProcedureTableName("CTL_TS_CUSTOM_LISTS")]
		[ StoredProcedureOriginalQuery("CREATE PROCEDURE spCustomLists_UPDATE ( @FLDCOD           System.UInt16, @Original_FLDCOD  System.UInt16, @LSTIDX           System.UInt32, @Original_LSTIDX  System.UInt32, @LSTITEM          System.String, @Original_LSTITEM System.String, @LSTDEF           System.Boolean, @Original_LSTDEF  System.Boolean) AS UPDATE CTL_TS_CUSTOM_LISTS SET FLDCOD =@FLDCOD, LSTIDX =@LSTIDX, LSTITEM=@LSTITEM, LSTDEF =@LSTDEF WHERE FLDCOD =@Original_FLDCOD  AND LSTIDX =@Original_LSTIDX  AND LSTITEM=@Original_LSTITEM AND LSTDEF =@Original_LSTDEF")]
		public static void spCustomLists_UPDATE(UInt16 __paramFLDCOD, UInt16 __paramOriginal_FLDCOD, UInt32 __paramLSTIDX, UInt32 __paramOriginal_LSTIDX, System.String __paramLSTITEM, System.String __paramOriginal_LSTITEM, System.Boolean __paramLSTDEF, System.Boolean __paramOriginal_LSTDEF, Sage.Data.CRE.IDataBridge dbconnection, out int recordsaffected)
		{
			// Bad connection
			if (null == dbconnection)
			{
				throw new StoredProcedureException("Bad Connection");
			}

			// set recordsaffected
			recordsaffected = 0;

			// create a new hashtable for SET fields
			Hashtable setFields = new Hashtable();

            // add the parameters to the hashtable
            setFields.Add("FLDCOD", __paramFLDCOD);
            // All four columns are written, including FLDCOD and LSTIDX, which also take part in
            // finding the row. An update can therefore move an entry to another field code or
            // index.
            setFields.Add("LSTIDX", __paramLSTIDX);
            setFields.Add("LSTITEM", __paramLSTITEM);
            setFields.Add("LSTDEF", __paramLSTDEF);

            // create a new hashtable for the WHERE fields
            Hashtable whereFields = new Hashtable();

            // add the WHERE parameters
            whereFields.Add("__paramFLDCOD", __paramFLDCOD);
            // New and prior values sit side by side under parameter names; the clause refers only
            // to the __paramOriginal_ entries.
            whereFields.Add("__paramOriginal_FLDCOD", __paramOriginal_FLDCOD);
            whereFields.Add("__paramLSTIDX", __paramLSTIDX);
            whereFields.Add("__paramOriginal_LSTIDX", __paramOriginal_LSTIDX);
            whereFields.Add("__paramLSTITEM", __paramLSTITEM);
            whereFields.Add("__paramOriginal_LSTITEM", __paramOriginal_LSTITEM);
            whereFields.Add("__paramLSTDEF", __paramLSTDEF);
            whereFields.Add("__paramOriginal_LSTDEF", __paramOriginal_LSTDEF);
            
			// Four comparisons are joined with AND, LSTDEF included. A row that anyone has changed
			// since it was read no longer equals all four prior values.
			dbconnection.ExecuteNonQuery("CTL_TS_CUSTOM_LISTS", " FLDCOD = __paramOriginal_FLDCOD"
                                                            + "   AND"
                                                            + "   LSTIDX = __paramOriginal_LSTIDX"
                                                            + "   AND"
                                                            + "   LSTITEM = __paramOriginal_LSTITEM"
                                                            + "   AND"
                                                            + "   LSTDEF = __paramOriginal_LSTDEF ", whereFields, setFields, QueryType.Update, out recordsaffected);
		}
		#endregion
		#region spCustomLists_INSERT
		/// <summary>
		/// Adds one entry to CTL_TS_CUSTOM_LISTS from its four values; nothing is read back, and
		/// the count comes from the bridge.
		/// </summary>
		[ StoredProcedureOriginalQuery("CREATE PROCEDURE spCustomLists_INSERT ( @FLDCOD  System.UInt16, @LSTIDX  System.UInt32, @LSTITEM System.String, @LSTDEF  System.Boolean) AS INSERT INTO CTL_TS_CUSTOM_LISTS ( FLDCOD, LSTIDX, LSTITEM, LSTDEF) VALUES ( @FLDCOD, @LSTIDX, @LSTITEM, @LSTDEF)")]
		[StoredProcedureTableName("CTL_TS_CUSTOM_LISTS")]
		public static void spCustomLists_INSERT(UInt16 __paramFLDCOD, UInt32 __paramLSTIDX, System.String __paramLSTITEM, System.Boolean __paramLSTDEF, Sage.Data.CRE.IDataBridge dbconnection, out int recordsaffected)
		{
			// Bad connection
			if (null == dbconnection)
			{
				throw new StoredProcedureException("Bad Connection");
			}

			// set recordsaffected
			recordsaffected = 0;

			// create a new hashtable for SET fields
			Hashtable setFields = new Hashtable();

            // add the parameters to the hashtable
            setFields.Add("FLDCOD", __paramFLDCOD);
            // setFields holds the four values to store, starting with FLDCOD above.
            setFields.Add("LSTIDX", __paramLSTIDX);
            setFields.Add("LSTITEM", __paramLSTITEM);
            setFields.Add("LSTDEF", __paramLSTDEF);

            // create a new hashtable for the WHERE fields
            Hashtable whereFields = new Hashtable();

            // add the WHERE parameters
            whereFields.Add("__paramFLDCOD", __paramFLDCOD);
            // These parameter-keyed copies mirror the @ parameters of the insert SQL text, as in
            // spSections_INSERT.
            whereFields.Add("__paramLSTIDX", __paramLSTIDX);
            whereFields.Add("__paramLSTITEM", __paramLSTITEM);
            whereFields.Add("__paramLSTDEF", __paramLSTDEF);
            
			// Uses the same empty clause and insert path as spSections_INSERT.
			dbconnection.ExecuteNonQuery("CTL_TS_CUSTOM_LISTS", "", whereFields, setFields, QueryType.Insert, out recordsaffected);
		}
		#endregion
		#region spCustomLists_DELETE
		/// <summary>
		/// Deletes the list entry whose four columns equal the given values, so a caller holding
		/// only FLDCOD and LSTIDX must still supply LSTITEM and LSTDEF as read.
		/// </summary>
		[ StoredProcedureOriginalQuery("CREATE PROCEDURE spCustomLists_DELETE ( @Original_FLDCOD  System.UInt16, @Original_LSTIDX  System.UInt32, @Original_LSTITEM System.String, @Original_LSTDEF  System.Boolean) AS DELETE FROM CTL_TS_CUSTOM_LISTS WHERE FLDCOD =@Original_FLDCOD  AND LSTIDX =@Original_LSTIDX  AND LSTITEM=@Original_LSTITEM AND LSTDEF =@Original_LSTDEF")]
		[StoredProcedureTableName("CTL_TS_CUSTOM_LISTS")]
		public static void spCustomLists_DELETE(UInt16 __paramOriginal_FLDCOD, UInt32 __paramOriginal_LSTIDX, System.String __paramOriginal_LSTITEM, System.Boolean __paramOriginal_LSTDEF, Sage.Data.CRE.IDataBridge dbconnection, out int recordsaffected)
		{
			// Bad connection
			if (null == dbconnection)
			{
				throw new StoredProcedureException("Bad Connection");
			}

			// create a new hashtable for the WHERE fields
			Hashtable whereFields = new Hashtable();

            // add the WHERE parameters
            whereFields.Add("__paramOriginal_FLDCOD", __paramOriginal_FLDCOD);
            // Each key matches the token of the same name in the clause below.
            whereFields.Add("__paramOriginal_LSTIDX", __paramOriginal_LSTIDX);
            whereFields.Add("__paramOriginal_LSTITEM", __paramOriginal_LSTITEM);
            whereFields.Add("__paramOriginal_LSTDEF", __paramOriginal_LSTDEF);
            
			// set recordsaffected
			recordsaffected = 0;
			
			// setFields is null for a delete. The clause matches a row only when all four prior
			// values agree.
			dbconnection.ExecuteNonQuery("CTL_TS_CUSTOM_LISTS", " FLDCOD = __paramOriginal_FLDCOD"
                                                            + "   AND"
                                                            + "   LSTIDX = __paramOriginal_LSTIDX"
                                                            + "   AND"
                                                            + "   LSTITEM = __paramOriginal_LSTITEM"
                                                            + "   AND"
                                                            + "   LSTDEF = __paramOriginal_LSTDEF ", whereFields, null, QueryType.Delete, out recordsaffected);
		}
		#endregion
	}
}
