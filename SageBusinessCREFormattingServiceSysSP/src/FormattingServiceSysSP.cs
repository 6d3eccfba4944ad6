/*
 * Three public procedures return the system field, section and custom-list tables as DataSets,
 * each handing Scan a table name and a flat array of stored-name and output-name pairs. Scan
 * splits the pairs into a column list and a rename map, reads the table through the bridge without
 * a lock, wraps the one resulting table in a new DataSet, and sets the records-affected count.
 * Each procedure's pairs list the columns of its attributes in the same order, with the aliases of
 * the attribute's query as output names.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Data;

using Sage.Data.CRE;

namespace Sage.Business.CRE
{
	/// <summary>
	/// The formatting service's procedures over the system tables (013 reads them through the
	/// system connection): the standard fields, their sections and their custom lists, under the
	/// column names the accounting procedures of FormattingServiceSP give.
	/// </summary>
	public class FormattingServiceSysSP
	{
		[StoredProcedureOriginalQuery("CREATE PROCEDURE spSysFields() AS SELECT FIELD_NUMBER AS FieldCode, FIELD_DESCRIPTION AS Description, FIELD_LENGTH AS Length FROM FLD_TS_FIELDS")]
		[StoredProcedureColumns(new String[] {"FIELD_NUMBER", "FIELD_DESCRIPTION", "FIELD_LENGTH"})]
		[StoredProcedureTableName("FLD_TS_FIELDS")]
		public static DataSet spSysFields(IDataBridge dbconnection, out int recordsaffected)
		{
			// FIELD_NUMBER comes out as FieldCode, FIELD_DESCRIPTION as Description and
			// FIELD_LENGTH as Length.
			return Scan(dbconnection, "FLD_TS_FIELDS", new string[] {"FIELD_NUMBER", "FieldCode", "FIELD_DESCRIPTION", "Description", "FIELD_LENGTH", "Length"}, out recordsaffected);
		}

		[StoredProcedureOriginalQuery("CREATE PROCEDURE spSysSections() AS SELECT FLDCODE AS FieldCode, SECTION AS Section, CNDESC AS Description, CSLEN AS Length FROM FLD_TS_SECTIONS")]
		[StoredProcedureColumns(new String[] {"FLDCODE", "SECTION", "CNDESC", "CSLEN"})]
		[StoredProcedureTableName("FLD_TS_SECTIONS")]
		public static DataSet spSysSections(IDataBridge dbconnection, out int recordsaffected)
		{
			return Scan(dbconnection, "FLD_TS_SECTIONS", new string[] {"FLDCODE", "FieldCode", "SECTION", "Section", "CNDESC", "Description", "CSLEN", "Length"}, out recordsaffected);
		}

		[StoredProcedureOriginalQuery("CREATE PROCEDURE spSysCustomLists() AS SELECT FIELD_CODE AS FieldCode, LIST_INDEX AS Id, LIST_ITEM AS Description, LIST_DEFAULT AS Default FROM FLD_TS_CUSTOM_LISTS")]
		[StoredProcedureColumns(new String[] {"FIELD_CODE", "LIST_INDEX", "LIST_ITEM", "LIST_DEFAULT"})]
		[StoredProcedureTableName("FLD_TS_CUSTOM_LISTS")]
		public static DataSet spSysCustomLists(IDataBridge dbconnection, out int recordsaffected)
		{
			return Scan(dbconnection, "FLD_TS_CUSTOM_LISTS", new string[] {"FIELD_CODE", "FieldCode", "LIST_INDEX", "Id", "LIST_ITEM", "Description", "LIST_DEFAULT", "Default"}, out recordsaffected);
		}

		/// <summary>
		/// Every row of the table, the columns given as pairs of stored name and output name.
		/// </summary>
		private static DataSet Scan(IDataBridge dbconnection, string tableName, string[] columnPairs, out int recordsaffected)
		{
			// The connection is checked before anything is built, so a null bridge throws
			// StoredProcedureException and leaves recordsaffected unset.
			if (null == dbconnection)
			{
				throw new StoredProcedureException("Bad Connection");
			}
			StringCollection columns = new StringCollection();
			Hashtable columnnames = new Hashtable();
			// The loop steps by two over an even-length array: six entries give three columns.
			for (int i = 0; i < columnPairs.Length; i += 2)
			{
				columns.Add(columnPairs[i]);
				// Hashtable.Add throws on a repeated key, so each stored name may appear only
				// once.
				columnnames.Add(columnPairs[i], columnPairs[i + 1]);
			}

			DataSet resultset = new DataSet();
			// The scan gets an empty string, two empty Hashtables and LockAction.NoLock.
			DataTable table = dbconnection.ExecuteScan(tableName, "", new Hashtable(), new Hashtable(), columns, columnnames, LockAction.NoLock);
			resultset.Tables.Add(table);
			// Records affected is the row count of the returned table: 12 rows give 12.
			recordsaffected = table.Rows.Count;
			return resultset;
		}
	}
}
