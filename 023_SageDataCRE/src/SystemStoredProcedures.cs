/*
 * Exposes public static procedures that a host finds and calls by reflection. Each takes its named
 * arguments, then an IDataBridge, then an out record count, and returns a DataSet. Most wrap a
 * bridge scan or DataSchemaBuilder output in a one-table DataSet. The text-formatting procedures
 * first read one field's schema row through sp_getFieldSchemaData, then pass its correspondence
 * code and section to IDataBridgeFormatting. Procedure specs are semicolon-separated strings.
 * GetInstance resolves the object that owns a procedure, loading or compiling it and caching the
 * result in two static hashtables. GetProcedureName picks out the method name, and the
 * introspection procedures combine the two.
 */
using System;
using System.Reflection;
using System.Data;
using System.IO;
using System.Collections;
using System.Collections.Specialized;
using System.Xml.Serialization;

using Sage.Configuration;

using Sage.Data.CRE;

using Sage.Data.AOF;

namespace Sage.Data.CRE
{
	// 	provides custom stored procedures for querying the dataTalk
	// 	runtime execution information.
	// 	These stored procedures should either be chained off from
	// 	another stored procedure module's static methods, or be
	// 	used as the initial stored procedure module referenced in the
	// 	stored procedure's parameters (when not explicitly provided).
	// 	These static/public procedures are dynamically detectable
	// 	by the host stored procedure manager using reflection.
	// 		

	public class SystemStoredProcedures
	{
		/// <summary>
		/// Scans ZZ_SCHEMA_TABLES without a filter and returns its rows as a table named
		/// "TableNames", with the row count as recordsAffected.
		/// </summary>
		public static DataSet sp_getTableNames(IDataBridge dbConnection, out int recordsAffected)
		{
			DataSet ds = new DataSet();
			recordsAffected = 0;
			if (dbConnection == null)
			{
				throw new ArgumentException("Bad Connection", "dbConnection");
			}
			DataTable dtTableNames = dbConnection.ExecuteScan("ZZ_SCHEMA_TABLES", "", null, null, null, null, LockAction.NONE);
			dtTableNames.TableName = "TableNames";
			// The copy is added rather than the scanned table, because a DataTable can belong to
			// only one DataSet and the scan result may already have one.
			ds.Tables.Add(dtTableNames.Copy());
			recordsAffected = dtTableNames.Rows.Count;
			return ds;
		}
		//
		// The data API through which stored procedures are exposed
		// allows the data provider to request certain nuances
		// to be handled underneath the hood by not specifying
		// a parameter override.  That is to say, not specifying
		// a table name will fall back on the database connection's
		// context table name as the table to operate off.  This means that
		// the specific named table functions are merely for convenience because
		// they already know the table name in advance.  Thus, you can see
		// certain stored procedures like this which ignore the table name parameter.
		//
		public static DataSet sp_ActivateKey(string __paramFileName, int __paramKeyNumber, bool __paramActivate, IDataBridge dbConnection, out int recordsAffected)
		{
			// A bridge without IDataBridgeKeys gets back an empty "Results" table and no key is
			// touched.
			recordsAffected = 0;
			DataSet ds = new DataSet();
			DataTable dt = ds.Tables.Add();
			dt.Columns.Add("Results", typeof(bool));
			if (dbConnection is IDataBridgeKeys)
			{
				string filetype = "";
				try
				{
					// The file type is the text after the last dot, so "CUST.DAT" gives "DAT".
					// With no dot, LastIndexOf returns -1 and the whole name is used; a null name
					// throws into the catch.
					filetype = __paramFileName.Substring(__paramFileName.LastIndexOf(".") + 1);
				}
				catch (Exception)
				{
					throw new DataException(
						"File name does not include extension.  Unable to derive file type from the file name.");
				}
				if (__paramActivate)
				{
					((IDataBridgeKeys)dbConnection).ActivateKey(filetype, __paramFileName, __paramKeyNumber);
				}
				else
				{
					((IDataBridgeKeys)dbConnection).DeactivateKey(filetype, __paramFileName, __paramKeyNumber);
				}
				// The single row reports the key state read back from the bridge after the change,
				// not the requested flag.
				dt.Rows.Add(new object[] {((IDataBridgeKeys)dbConnection).IsKeyActive(filetype, __paramFileName, __paramKeyNumber)});
			}
			return ds;
		}

		/// <summary>
		/// Resolves the owning object, finds the named method on it and joins the OriginalQuery
		/// text of every non-inherited StoredProcedureOriginalQueryAttribute into one row. An
		/// unresolved owner gives an empty table.
		/// </summary>
		public static DataSet sp_getOriginalQuery(string __paramStoredProcedure, IDataBridge dbConnection, out int recordsAffected)
		{
			DataSet ds = new DataSet();
			DataTable dt = ds.Tables.Add();
			dt.Columns.Add("Results");
			recordsAffected = 0;
			object instance = GetInstance(__paramStoredProcedure, dbConnection);
			if (instance != null)
			{
				string procedureName = GetProcedureName(__paramStoredProcedure);
				MethodInfo mi = instance.GetType().GetMethod(procedureName);
				object[] results = mi.GetCustomAttributes(typeof (StoredProcedureOriginalQueryAttribute), false);
				string query = "";
				foreach (StoredProcedureOriginalQueryAttribute attr in results)
				{
					query += attr.OriginalQuery;
				}
				dt.Rows.Add(new object[] {query});
			}
			return ds;
		}

		// generic method for querying 
		public static DataSet sp_getRecordsLikeSectioned(string __paramTableName, string __paramFieldName,
		                                                 string __paramSelectFieldsCommaDelimited,
		                                                 string __paramUnformattedFieldValue, IDataBridge dbConnection,
		                                                 out int recordsAffected)
		{
			// Builds a prefix from a partial value of a sectioned string field and returns the
			// rows whose column starts with that prefix. The field's DATA schema row supplies its
			// type, correspondence code and column name. The recordsAffected left at the end is
			// the 1 set by sp_getFormattedText, not the scan's row count.
			DataTable fieldInfo =
				sp_getFieldSchemaData(__paramTableName, "DATA", __paramFieldName, dbConnection, out recordsAffected)
					.Tables[0];
			DataTable sections = DataSchemaBuilder.GetSectionsTable(dbConnection);
			// The DataType cell holds a Type object, and only string fields are accepted.
			if (fieldInfo.Rows[0]["DataType"] != typeof (string))
			{
				throw new Exception("Works only with string types");
			}
			// check first see how many sections are in this field
			// scan sections for this field (should look like
			// fldCode = {correspondencecode} and >0 and section <>0
			DataRow[] dirows =
				sections.Select(string.Format("{0}={1} and {2}<>0 and {3}<>0", "FLDCODE", fieldInfo.Rows[0]["CorrespondenceCode"],
				                              "CSLEN", "SECTION"));
			// The sum of all matching section lengths is the full unformatted width that the value
			// is padded to with "0" before formatting.
			int totalLength = 0;
			foreach (DataRow dirow in dirows)
			{
				totalLength += (ushort) dirow["CSLEN"];
			}
			int lengthOriginal = __paramUnformattedFieldValue.Length;
			while (__paramUnformattedFieldValue.Length < totalLength)
			{
				__paramUnformattedFieldValue += "0";
			}
			// turns out it doesn't matter anyway... so just format the entire field and trim off the right thing
			DataSet ds = sp_getFormattedText(__paramTableName, __paramFieldName, __paramUnformattedFieldValue, dbConnection,
			                                 out recordsAffected);
			string result = (string) ds.Tables[0].Rows[0][0];
			// Starting from the caller's original length, each section boundary the position has
			// passed adds one character. For sections of 3, 4 and 2 and input "12345", the
			// position goes from 5 to 6, so the formatted text is cut to its first six characters.
			int position = lengthOriginal;
			int accumulatedLength = 0;
			foreach (DataRow dirow in dirows)
			{
				accumulatedLength += (ushort) dirow["CSLEN"];
				if (position > accumulatedLength) position++;
			}
			result = result.Remove(position, result.Length - position);


			// The select list is split on commas and each name trimmed, so "A, B" selects "A" and
			// "B".
			string[] fields = __paramSelectFieldsCommaDelimited.Split(new char[] {','});
			StringCollection __paramFieldsSelected = new StringCollection();
			foreach (string fd in fields)
			{
				__paramFieldsSelected.Add(fd.Trim());
			}
			string columnName = fieldInfo.Rows[0]["ColumnName"].ToString();
			DataSet ret = new DataSet();
			// Quotes in the prefix are doubled so it stays a literal inside the LIKE filter.
			ret.Tables.Add(dbConnection.ExecuteScan(__paramTableName,
			                                        string.Format("{0} like '{1}%'", columnName, result.Replace("'", "''")), null, null,
			                                        __paramFieldsSelected, null, LockAction.NONE));
			return ret;
		}


		/// <summary>
		/// Returns one row of default values for a table. A table the bridge accepts uses the
		/// stored default record and list defaults. Any other name builds defaults from the system
		/// schema of the system connection.
		/// </summary>
		public static DataSet sp_getDefaultValues(string __paramTableName, IDataBridge dbConnection, out int recordsAffected)
		{
			DataSet ds = null;
			if (dbConnection.ValidTableName(__paramTableName))
			{
				StringCollection fieldsToSelect = new StringCollection();
				fieldsToSelect.Add("__DEFAULT_RECORD_VALUES__");
				// Selecting the special "__DEFAULT_RECORD_VALUES__" field yields the stored
				// defaults, and row 0 of the result is edited below.
				DataTable dt = dbConnection.ExecuteScan(__paramTableName, "", null, null, fieldsToSelect, null, LockAction.NONE);

				recordsAffected = dt.Rows.Count;

				// This overwrites the scan count, so recordsAffected ends as the number of schema
				// fields.
				DataSet schemaData = sp_getSchemaData(__paramTableName, "DATA", dbConnection, out recordsAffected);
				// populate in lists and defaults
				DataTable dtSchema = schemaData.Tables[0];

				// this is a bit expensive, so only do it once and then use the local copies
				DataTable customLists = null;
				// Both lookup tables start null and are passed by ref, so GetDefaultValueFromList
				// loads each at most once per call.
				DataTable fieldsTable = null;
				foreach (DataRow dr in dtSchema.Rows)
				{
					bool flFormatted = (bool) dr["Formatted"];
					bool flAlphaChoice = (bool) dr["AlphaChoice"];
					int correspondenceCode = (int) dr["CorrespondenceCode"];
					if (flFormatted)
					{
						if (flAlphaChoice && correspondenceCode != 0)
						{
							// Only formatted alpha-choice fields with a nonzero correspondence
							// code take their default from a custom list, which replaces the
							// stored value.
							dt.Rows[0][dr["ColumnName"].ToString()] = GetDefaultValueFromList(dbConnection, ref customLists,
							                                                                              ref fieldsTable,
							                                                                              correspondenceCode);
						}
					}
					//Workbook field type Yes No must be cast to a bool.
					if (dr["DataType"].ToString() == "System.Boolean")
					{
						// The stored Yes/No value is converted in place so the cell holds a bool.
						dt.Rows[0][dr["ColumnName"].ToString()] = Convert.ToBoolean((dt.Rows[0][dr["ColumnName"].ToString()]));
					}
				}

				ds = new DataSet();
				ds.Tables.Add(dt.Copy());
			}
			else
			{
				// Rows of the system schema become columns of a new table, and the defaults array
				// is filled in the same order so that it lines up with those columns.
				ds = sp_getSchemaData(__paramTableName, "SYSTEM", dbConnection.GetSystemConnection(), out recordsAffected);
				DataTable systemSchemaData = ds.Tables.Add();
				object[] defaults = new object[ds.Tables[0].Rows.Count];
				int i = 0;
				foreach (DataRow dr in ds.Tables[0].Rows)
				{
					DataColumn col = systemSchemaData.Columns.Add(dr["FieldName"].ToString(), (Type) dr["DataType"]);
					col.Caption = dr["FieldDescription"].ToString();
					if (col.DataType == typeof (DateTime))
					{
						// Date fields default to 1 January of year 1, and strings default to
						// empty.
						col.DefaultValue = new DateTime(1, 1, 1);
						defaults[i] = new DateTime(1, 1, 1);
					}
					else if (col.DataType == typeof (string))
					{
						col.DefaultValue = "";
						defaults[i] = "";
					}
					else
					{
						// Every other type converts the schema's InitialValue with
						// Convert.ChangeType, which throws if the value cannot become that type.
						col.DefaultValue = Convert.ChangeType(dr["InitialValue"], col.DataType);
						defaults[i] = Convert.ChangeType(dr["InitialValue"], col.DataType);
					}
					i++;
				}
				systemSchemaData.Rows.Add(defaults);
				// Dropping the schema table at index 0 leaves the defaults table as the only
				// table. recordsAffected keeps the schema field count.
				ds.Tables.RemoveAt(0);
			}
			return ds;
		}

		/// <summary>
		/// Returns a copy of DataSchemaBuilder's data-table list, with its row count as
		/// recordsAffected.
		/// </summary>
		public static DataSet sp_getDataTableNames(IDataBridge dbConnection, out int recordsAffected)
		{
			DataSet ds = new DataSet();
			recordsAffected = 0;
			if (dbConnection == null)
			{
				throw new ArgumentException("Bad Connection", "dbConnection");
			}
			DataTable dt = DataSchemaBuilder.GetDataTables(dbConnection);
			ds.Tables.Add(dt.Copy());
			recordsAffected = dt.Rows.Count;
			return ds;
		}

		/// <summary>
		/// Lists procedure names. It lists the owner's public static methods that start with "sp",
		/// then appends this class's public static methods whenever the owner is not this class.
		/// </summary>
		public static DataSet sp_getStoredProcedureNames(string __paramStoredProcedureName, IDataBridge dbConnection,
		                                                 out int recordsAffected)
		{
			recordsAffected = 0;
			if (dbConnection == null)
			{
				throw new ArgumentException("Bad Connection", "dbConnection");
			}
			DataSet ds = new DataSet();
			DataTable dt = new DataTable("StoredProcedureNames");
			ds.Tables.Add(dt);
			dt.Columns.Add("Names", typeof (string));
			object instance = GetInstance(__paramStoredProcedureName, dbConnection);
			if (instance != null)
			{
				MethodInfo[] mis = instance.GetType().GetMethods();
				foreach (MethodInfo mi in mis)
				{
					// Substring(0, 2) needs a name of at least two characters.
					if (mi.IsStatic && mi.IsPublic && mi.Name.Substring(0, 2) == "sp")
					{
						dt.Rows.Add(new object[] {mi.Name});
						recordsAffected++;
					}
				}
			}
			// this is the same as the default... So...
			if (!(instance is SystemStoredProcedures))
			{
				SystemStoredProcedures ss = new SystemStoredProcedures();
				MethodInfo[] mis = ss.GetType().GetMethods();
				foreach (MethodInfo mi in mis)
				{
					if (mi.IsStatic && mi.IsPublic)
					{
						dt.Rows.Add(new object[] {mi.Name});
						recordsAffected++;
					}
				}
			}
			return ds;
		}

		/// <summary>
		/// Lists the caller-facing parameters of a procedure. It looks on the resolved owner first
		/// and falls back to this class, and it returns an empty table when neither has the method.
		/// </summary>
		public static DataSet sp_getStoredProcedureParameters(string __paramStoredProcedureName, IDataBridge dbConnection,
		                                                      out int recordsAffected)
		{
			recordsAffected = 0;
			if (dbConnection == null)
			{
				throw new ArgumentException("Bad Connection", "dbConnection");
			}
			DataSet ds = new DataSet();
			DataTable dt = new DataTable(GetProcedureName(__paramStoredProcedureName) + "_Parameters");
			ds.Tables.Add(dt);
			dt.Columns.Add("ParameterName", typeof (string));
			dt.Columns.Add("DataType", typeof (string));
			object instance = GetInstance(__paramStoredProcedureName, dbConnection);
			MethodInfo procMI = null;
			if (instance != null)
			{
				procMI = instance.GetType().GetMethod(GetProcedureName(__paramStoredProcedureName));
			}
			if (procMI == null)
			{
				// try system sp, and if not just return empty
				SystemStoredProcedures ss = new SystemStoredProcedures();
				procMI = ss.GetType().GetMethod(GetProcedureName(__paramStoredProcedureName));
			}
			if (procMI != null)
			{
				ParameterInfo[] pis = procMI.GetParameters();
				foreach (ParameterInfo pi in pis)
				{
					if (pi.ParameterType == typeof (IDataBridge))
					{
						// The bridge and the out count that follow it are supplied by the host, so
						// listing stops at the first IDataBridge.
						break; // break after last reference so ignore rest
					}
					// The first seven characters, the length of "__param", are stripped, so
					// "__paramTableName" becomes "@TableName".
					string paramName = "@" + pi.Name.Remove(0, "__param".Length);
					dt.Rows.Add(new object[] {paramName, pi.ParameterType});
					recordsAffected++;
				}
			}
			return ds;
		}

		/// <summary>
		/// Lists the table's fields from GetFields as strings: name, description, full type name
		/// and field number.
		/// </summary>
		public static DataSet sp_getFieldDefinitions(string __paramTableName, IDataBridge dbConnection, out int recordsAffected)
		{
			if (dbConnection == null)
			{
				throw new ArgumentException("Bad Connection", "dbConnection");
			}
			ArrayList nfields = dbConnection.GetFields(__paramTableName);
			DataTable dt = new DataTable();
			dt.Columns.Add("Name");
			dt.Columns.Add("Description");
			dt.Columns.Add("DataType");
			dt.Columns.Add("FieldNumber");
			foreach (ITSFieldInfo nfi in nfields)
			{
				dt.Rows.Add(new object[] {nfi.Name, nfi.Description, nfi.DataType.FullName, nfi.FieldNumber.ToString()});
			}
			DataSet ds = new DataSet();
			ds.Tables.Add(dt);
			recordsAffected = dt.Rows.Count;
			return ds;
		}

		/// <summary>
		/// Reads the field's SYSTEM schema row and asks the formatter for its section count.
		/// Unformatted fields report 0.
		/// </summary>
		public static DataSet sp_getSectionCount(string __paramTableName, string __paramFieldName, IDataBridge dbConnection,
		                                         out int recordsAffected)
		{
			if (dbConnection == null)
			{
				throw new ArgumentException("Bad Connection", "dbConnection");
			}
			if (!(dbConnection is IDataBridgeFormatting))
			{
				throw new ArgumentException("Bad Connection", "dbConnection");
			}
			// Row 0 must exist, so the field name has to match a field of the table.
			DataSet ds = sp_getFieldSchemaData(__paramTableName, "SYSTEM", __paramFieldName, dbConnection, out recordsAffected);
			int sectionCount = 0;
			if ((bool) ds.Tables[0].Rows[0]["Formatted"])
			{
				sectionCount = ((IDataBridgeFormatting) dbConnection).GetSectionCount((int) ds.Tables[0].Rows[0]["CorrespondenceCode"]);
			}
			DataSet rds = new DataSet();
			rds.Tables.Add().Columns.Add("Result");
			rds.Tables[0].Rows.Add(new object[] {sectionCount});
			recordsAffected = 1;
			return rds;
		}

		/// <summary>
		/// Returns one section of the text for a formatted field, using the schema's section number
		/// plus the requested section. Unformatted fields return the text unchanged.
		/// </summary>
		public static DataSet sp_getSection(string __paramTableName, string __paramFieldName, int __paramSection,
		                                    string __paramText, IDataBridge dbConnection, out int recordsAffected)
		{
			if (dbConnection == null)
			{
				throw new ArgumentException("Bad Connection", "dbConnection");
			}
			if (!(dbConnection is IDataBridgeFormatting))
			{
				throw new ArgumentException("Bad Connection", "dbConnection");
			}
			DataSet ds = sp_getFieldSchemaData(__paramTableName, "SYSTEM", __paramFieldName, dbConnection, out recordsAffected);
			string sectionVal = __paramText;
			if ((bool) ds.Tables[0].Rows[0]["Formatted"])
			{
				sectionVal = ((IDataBridgeFormatting) dbConnection).GetSection((int) ds.Tables[0].Rows[0]["CorrespondenceCode"],
				                                                               (int) ds.Tables[0].Rows[0]["SectionNumber"],
				                                                               __paramSection, __paramText);
			}
			DataSet rds = new DataSet();
			rds.Tables.Add().Columns.Add("Result");
			rds.Tables[0].Rows.Add(new object[] {sectionVal});
			recordsAffected = 1;
			return rds;
		}

		/// <summary>
		/// Formats the text using the schema's section number. The final true selects formatting,
		/// and sp_getUnformattedText passes false for the reverse.
		/// </summary>
		public static DataSet sp_getFormattedText(string __paramTableName, string __paramFieldName, string __paramText,
		                                          IDataBridge dbConnection, out int recordsAffected)
		{
			if (dbConnection == null)
			{
				throw new ArgumentException("Bad Connection", "dbConnection");
			}
			if (!(dbConnection is IDataBridgeFormatting))
			{
				throw new ArgumentException("Bad Connection", "dbConnection");
			}
			DataSet ds = sp_getFieldSchemaData(__paramTableName, "SYSTEM", __paramFieldName, dbConnection, out recordsAffected);
			string txt = __paramText;

			if ((bool) ds.Tables[0].Rows[0]["Formatted"])
			{
				txt = ((IDataBridgeFormatting) dbConnection).FormatField((int) ds.Tables[0].Rows[0]["CorrespondenceCode"],
				                                                         (int) ds.Tables[0].Rows[0]["SectionNumber"], __paramText,
				                                                         true);
			}

			DataSet rds = new DataSet();
			rds.Tables.Add().Columns.Add("Result");
			rds.Tables[0].Rows.Add(new object[] {txt});
			recordsAffected = 1;
			return rds;
		}

		/// <summary>
		/// Same as sp_getFormattedText, except that the caller's section replaces the schema's
		/// section number.
		/// </summary>
		public static DataSet sp_getFormattedTextBySection(string __paramTableName, string __paramFieldName,
		                                                   string __paramText, int __paramSection, IDataBridge dbConnection,
		                                                   out int recordsAffected)
		{
			if (dbConnection == null)
			{
				throw new ArgumentException("Bad Connection", "dbConnection");
			}
			if (!(dbConnection is IDataBridgeFormatting))
			{
				throw new ArgumentException("Bad Connection", "dbConnection");
			}
			DataSet ds = sp_getFieldSchemaData(__paramTableName, "SYSTEM", __paramFieldName, dbConnection, out recordsAffected);
			string txt = __paramText;
			if ((bool) ds.Tables[0].Rows[0]["Formatted"])
			{
				txt = ((IDataBridgeFormatting) dbConnection).FormatField((int) ds.Tables[0].Rows[0]["CorrespondenceCode"],
				                                                         __paramSection, __paramText, true);
			}
			DataSet rds = new DataSet();
			rds.Tables.Add().Columns.Add("Result");
			rds.Tables[0].Rows.Add(new object[] {txt});
			recordsAffected = 1;
			return rds;
		}

		/// <summary>
		/// Strips formatting by calling FormatField with false. Text for an unformatted field comes
		/// back as given.
		/// </summary>
		public static DataSet sp_getUnformattedText(string __paramTableName, string __paramFieldName, string __paramText,
		                                            IDataBridge dbConnection, out int recordsAffected)
		{
			if (dbConnection == null)
			{
				throw new ArgumentException("Bad Connection", "dbConnection");
			}
			if (!(dbConnection is IDataBridgeFormatting))
			{
				throw new ArgumentException("Bad Connection", "dbConnection");
			}
			DataSet ds = sp_getFieldSchemaData(__paramTableName, "SYSTEM", __paramFieldName, dbConnection, out recordsAffected);
			string txt = __paramText;
			if ((bool) ds.Tables[0].Rows[0]["Formatted"])
			{
				txt = ((IDataBridgeFormatting) dbConnection).FormatField((int) ds.Tables[0].Rows[0]["CorrespondenceCode"],
				                                                         (int) ds.Tables[0].Rows[0]["SectionNumber"], __paramText,
				                                                         false);
			}
			DataSet rds = new DataSet();
			rds.Tables.Add().Columns.Add("Result");
			rds.Tables[0].Rows.Add(new object[] {txt});
			recordsAffected = 1;
			return rds;
		}

		// these are provided for backward applications
		public static DataSet sp_DelayCacheFlush(bool __paramDelay, IDataBridge connection, out int recordsAffected)
		{
			recordsAffected = 0;
			if (connection is IDataBridgeCacheManagement)
			{
				((IDataBridgeCacheManagement) connection).DelayCacheFlush(__paramDelay);
			}
			return null;
		}

		/// <summary>
		/// Also returns a null DataSet and does nothing unless the bridge manages a cache.
		/// </summary>
		public static DataSet sp_FlushCache(IDataBridge connection, out int recordsAffected)
		{
			recordsAffected = 0;
			if (connection is IDataBridgeCacheManagement)
			{
				((IDataBridgeCacheManagement) connection).FlushCache();
			}
			return null;
		}

		// returns all fields, unless __paramFieldName is set to a valid field name in which case it
		// returns just for that field
		public static DataSet sp_getFieldSchemaData(string __paramTableName, string __paramType, string __paramFieldName,
		                                            IDataBridge dbConnection, out int recordsAffected)
		{
			// SetupTable creates the columns and GetSchemaDetails fills the rows. The callers here
			// pass "DATA" or "SYSTEM" as the type.
			if (dbConnection == null)
			{
				throw new ArgumentException("Bad Connection", "dbConnection");
			}
			DataTable dt = DataSchemaBuilder.SetupTable(dbConnection, __paramTableName);
			DataSchemaBuilder.GetSchemaDetails(dt, __paramTableName, __paramType, __paramFieldName, dbConnection);
			DataSet ds = new DataSet();
			ds.Tables.Add(dt.Copy());
			recordsAffected = dt.Rows.Count;
			return ds;
		}

		public static DataSet sp_getSchemaData(string __paramTableName, string __paramType, IDataBridge dbConnection,
		                                       out int recordsAffected)
		{
			if (dbConnection == null)
			{
				throw new ArgumentException("Bad Connection", "dbConnection");
			}
			// Passing an empty field name asks GetSchemaDetails for every field of the table.
			DataTable dt = DataSchemaBuilder.SetupTable(dbConnection, __paramTableName);
			DataSchemaBuilder.GetSchemaDetails(dt, __paramTableName, __paramType, "", dbConnection);
			DataSet ds = new DataSet();
			ds.Tables.Add(dt.Copy());
			recordsAffected = dt.Rows.Count;
			return ds;
		}

		/// <summary>
		/// Keeps the FieldName of each schema row whose PrimaryKeyField is true. The
		/// null-connection check happens inside sp_getSchemaData.
		/// </summary>
		public static DataSet sp_getPrimaryKeys(string __paramTableName, string __paramType, IDataBridge dataBridge,
		                                        out int recordsAffected)
		{
			DataSet ds = sp_getSchemaData(__paramTableName, __paramType, dataBridge, out recordsAffected);
			DataSet rds = new DataSet();
			DataTable keys = rds.Tables.Add();
			keys.Columns.Add("FieldName");
			foreach (DataRow dr in ds.Tables[0].Rows)
			{
				if ((bool) dr["PrimaryKeyField"])
				{
					keys.Rows.Add(new object[] {dr["FieldName"]});
				}
			}
			recordsAffected = keys.Rows.Count;
			return rds;
		}

		/// <summary>
		/// Reports the table name and comma-joined columns declared by attributes on the resolved
		/// procedure. A row is added only when exactly one attribute of each kind is found, and any
		/// exception leaves the table empty.
		/// </summary>
		public static DataSet sp_getStoredProcedureMetaInfo(string __paramStoredProcedureName, IDataBridge dbConnection,
		                                                    out int recordsAffected)
		{
			recordsAffected = 0;
			if (dbConnection == null)
			{
				throw new ArgumentException("Bad Connection", "dbConnection");
			}
			DataSet ds = new DataSet();
			DataTable dt = new DataTable(GetProcedureName(__paramStoredProcedureName) + "_MetaInfo");
			ds.Tables.Add(dt);
			dt.Columns.Add("TableName", typeof (string));
			dt.Columns.Add("ColumnNames", typeof (string));
			object instance = GetInstance(__paramStoredProcedureName, dbConnection);
			MethodInfo instanceMethod = null;
			if (instance != null)
			{
				instanceMethod = instance.GetType().GetMethod(GetProcedureName(__paramStoredProcedureName));
			}
			if (instanceMethod != null)
			{
				try
				{
					object[] tableNameAttrs =
						instanceMethod.GetCustomAttributes(typeof (StoredProcedureTableNameAttribute), true);
					object[] columnAttrs = instanceMethod.GetCustomAttributes(typeof (StoredProcedureColumnsAttribute), true);
					if (tableNameAttrs.Length == 1 && columnAttrs.Length == 1)
					{
						dt.Rows.Add(new object[]
							{
								((StoredProcedureTableNameAttribute) tableNameAttrs[0]).StoredProcedureTableName,
								string.Join(",", (string[]) ((StoredProcedureColumnsAttribute) columnAttrs[0]).Columns.ToArray(typeof (string)))
							});
					}
				}
				catch
				{
				}
			}
			return ds;
		}

		public const int SP_SPEC_EMBEDDED_RESOURCE = 4;
		public const int SP_SPEC_CLASS_IN_DLL = 3;
		public const int SP_SPEC_CLASS_IN_THIS_DLL_WITH_NAMESPACE = 2;

		// the only time the next 2 can have a
		// parameter that is a reference to an external
		// assembly is if *this* stored procedure is
		// the one sending all the calls to the external
		// assembly's procedures
		public const int SP_SPEC_CLASS_IN_THIS_DLL_SANS_NAMESPACE = 1;
		// $--$File=http://server/RemotePVAcctRepository/xSQLSP/DataTables.xssp;Sage.CRE.RemotePVAcct.xSQLSP.DataTables
		// $--$File=http://server/RemotePVAcctRepository/xSQLSP/DataTables.xssp;DataTables
		// $--$File=http://server/RemotePVAcctRepository/xSQLSP/DataTables.xssp;resource;Sage.CRE.RemotePVAcct.xSQLSP
		//		;DataTables

		private static string GetDefaultValueFromList(IDataBridge dbConnection, ref DataTable customLists,
		                                              ref DataTable fieldsTable, int code)
		{
			// Returns the single default list item for a field code, or "". The data connection's
			// custom lists are tried first, then the system connection's field lists.
			string s = "";
			if (customLists == null)
			{
				customLists = dbConnection.ExecuteScan("CTL_TS_CUSTOM_LISTS", "", null, null, null, null, LockAction.NONE);
			}
			if (customLists != null)
			{
				DataRow[] rows = customLists.Select(string.Format("FLDCOD={0} and LSTDEF=true", code));
				// Zero matches and several matches both fall through to the system table.
				if (rows.Length != 1)
				{
					if (fieldsTable == null)
					{
						fieldsTable = dbConnection.GetSystemConnection().ExecuteScan("FLD_TS_CUSTOM_LISTS", "", null, null, null,
						                                                             null, LockAction.NONE);
					}
					if (fieldsTable != null)
					{
						rows = fieldsTable.Select(string.Format("FIELD_CODE={0} and LIST_DEFAULT=true", code));
					}
					// If the system table could not be loaded, rows still holds the first lookup's
					// matches, which are never exactly one here, so the result stays "".
					if (rows.Length == 1)
					{
						s = rows[0]["LIST_ITEM"].ToString();
					}
				}
				else
				{
					s = rows[0]["LSTITEM"].ToString();
				}
			}
			return s;
		}

		/// <summary>
		/// Both caches are static and never emptied. _assemblyHash maps a resolved path to a
		/// created instance, and _spHash maps "path;part;resource" to a compiled class instance.
		/// </summary>
		private static Hashtable _assemblyHash = new Hashtable();
		private static Hashtable _spHash = new Hashtable();

		// return instance reference to stored procedure's owner...
		public static object GetInstance(string storedProcedureName, IDataBridge connection)
		{
			// With 3 parts the spec is file;class;procedure, and the class instance is created
			// once per resolved file. With 1 or 2 parts the owner is a fresh instance of this
			// class. With 4 or more parts, the resource named by the third part is compiled from
			// query text.
			object instance = null;
			string[] names = storedProcedureName.Split(new char[] {';'});
			if (names.Length == 3)
			{
				// the three part property is a filename;namespace.classname;procedurename
				string resolvedPath = Sage.Configuration.PathRegistrar.ResolveUrl(names[0]);
				if (_assemblyHash.Contains(resolvedPath))
				{
					instance = _assemblyHash[resolvedPath];
				}
				else
				{
					Assembly assembly = Assembly.LoadFrom(resolvedPath);
					// CreateInstance returns null for an unknown type, and that null is cached
					// like any other instance.
					instance = assembly.CreateInstance(names[1]);
					_assemblyHash.Add(resolvedPath, instance);
				}
			}
			else if (names.Length == 2 || names.Length == 1)
			{
				instance = new SystemStoredProcedures();
			}
			else if (names.Length >= 4)
			{
				string resolvedPath = Sage.Configuration.PathRegistrar.ResolveUrl(names[0]);
				string hashKey = string.Format("{0};{1};{2}", resolvedPath, names[1], names[2]);
				if (_spHash.Contains(hashKey))
				{
					instance = _spHash[hashKey];
				}
				else
				{
					Assembly assembly = Assembly.LoadFrom(resolvedPath);
					// The resource must exist in the loaded assembly, since a missing resource
					// gives a null stream to StreamReader.
					StreamReader sr = new StreamReader(assembly.GetManifestResourceStream(names[2]));
					string query = sr.ReadToEnd();
					StoredProcedure storedProcedure = new StoredProcedure();
					GenerateStoredProcedure(query, connection, ref storedProcedure);
					instance = storedProcedure.spClass;
					_spHash.Add(hashKey, instance);
				}
			}
			return instance;
		}

		/// <summary>
		/// Takes the last part of a 2-to-4-part spec, so "a;b;c;d" gives "d". A single part is
		/// returned whole, and five or more parts give "".
		/// </summary>
		public static string GetProcedureName(string storedProcedureName)
		{
			string procedureName = "";
			string[] names = storedProcedureName.Split(new char[] {';'});
			if (names.Length == 4)
			{
				procedureName = names[3];
			}
			else if (names.Length == 3)
			{
				procedureName = names[2];
			}
			else if (names.Length == 2)
			{
				procedureName = names[1];
			}
			else if (names.Length == 1)
			{
				procedureName = storedProcedureName;
			}
			return procedureName;
		}

		public static void GenerateStoredProcedure(string query, IDataBridge connection, ref StoredProcedure storedProcedure)
		{
			// Parses the query into procedures, rejects any invalid one, generates code, checks
			// validity again, then compiles everything into namespace "tmp".
			xSQLController C = new xSQLController();
			C.Initialize(connection);
			ArrayList storedProcedures = C.Parse(query); // parses into a collection of stored procedures...
			foreach (StoredProcedure sp in storedProcedures)
			{
				if (!sp.Valid)
				{
					throw new xSQLParserException(sp.Errors);
				}
			}
			// The seed is the current millisecond, and the class name is "sp" followed by a number
			// below 100,000,000.
			Random rn = new Random(DateTime.Now.Millisecond);

			C.GenerateCode(storedProcedures);

			foreach (StoredProcedure sp in storedProcedures)
			{
				if (!sp.Valid)
				{
					throw new xSQLParserException(sp.Errors);
				}
			}

			string name = "sp" + rn.Next(100000000);
			Assembly assembly = C.Compile(storedProcedures, "tmp", name, "", "", "");
			// All parsed procedures are compiled, but only the first is returned, carrying its
			// assembly and an instance of the generated class.
			storedProcedure = (StoredProcedure) storedProcedures[0];
			storedProcedure.spAssembly = assembly;
			storedProcedure.spClass = assembly.CreateInstance("tmp." + name);
		}
	}
}
