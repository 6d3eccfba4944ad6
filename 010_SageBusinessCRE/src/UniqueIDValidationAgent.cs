using System;
using System.Collections;
using System.Collections.Specialized;
using System.Xml;
using System.Data;
using System.ComponentModel;

using Sage.AOF;

using Sage.Messaging;

using Sage.Business.AOF;
using Sage.Business.CRE;

using Sage.Data.AOF;
using Sage.Data.CRE;

using Sage.Diagnostics;
using System.Text;

namespace Sage.Business.CRE
{
	/// <summary>
	/// When a unique key is specified, and not all of the key's components are populated, no validation is done
	/// When a unique key is specified and all components are populated and its key is changed, the table is queried to verify that the id is unique
	/// When a unique key is not specified, and there are literally no parts of the primary key, no validation is done
	/// When a unique key is not specified and the primary key has components, and they are all populated, and the primary key is changed, the table is queried
	/// When a unique key is specified but no availability for querying is, the colChangeEvents are checked against the data memory.
	/// </summary>
	public class UniqueIDValidationAgent : Agent
	{
		public UniqueIDValidationAgent()
		{
		}

		#region Agent Overrides
		protected override void OnActivate()
		{
			ArgumentValidator.ValidateNonEmptyString(SourceTableName, "SourceTableName", GetType().ToString());

			DataTable dt = GetDataTable();
			// Each activation adds another handler to the same table.
			dt.ColumnChanging += new DataColumnChangeEventHandler(ColumnChanging);
		}

		/// <summary>
		/// Checks run only once every required key segment has a value, taking the proposed value
		/// for the column being changed; until then a partly filled new row cannot be compared.
		/// </summary>
		private void ColumnChanging(object sender, DataColumnChangeEventArgs e)
		{
			// when we are adding new though we can't always determine that we are a duplicated key, because no key
			// component may be populated yet.
			if (IsKeyColumn(e.Column.ColumnName) && AllRequiredKeySegmentsAreSpecified(GetKeySegments(), e.Row, e))
			{
				ValidateUniqueKey(e.Row, DataRowAction.Nothing, e);
			}
		}

		// No matter what "action" we have, we are given the opportunity to validate the row.  This is also our opportunity to look at the colChangeEvents
		// that may have come with calls like "SetError".
		private void ValidateUniqueKey(DataRow row, DataRowAction action, DataColumnChangeEventArgs colChangeEvents)
		{
			StringCollection keySegments = GetKeySegments();

			if (keySegments != null && keySegments.Count > 0)
			{
				bool keyIsUnique = true;

				 // build a rowfilter that will collide with just this row and only for columns that are key segments
				string whereClause = BuildWhereClause(keySegments, row, colChangeEvents, true);

				DataRow[] rows = row.Table.Select(whereClause);
				if (rows.Length == 1)
				{
					if (!ReferenceEquals(rows[0], row))
						// not the same reference, meaning that this "unique" record got checked when some unique relationship changed...
					{
						keyIsUnique = false;
					}
				}
				else if (rows.Length > 1)
				{
					// we are in a state where more than one row in the memory copy has this UID -- that is totally 
					// unacceptable.
					keyIsUnique = false;
				}

				// The database is checked only when the key actually changed and no original,
				// unchanged or deleted row in memory already holds it, since such a row stands for
				// a database record this table owns.
				if (keyIsUnique && KeyHasBeenModified(keySegments, row, colChangeEvents) && !InMemoryTableValidationOnly)
				{
					rows = row.Table.Select(whereClause, "", DataViewRowState.Deleted | DataViewRowState.Unchanged | DataViewRowState.ModifiedOriginal);
					if (rows.Length == 0) // no original (unchanged, modified or deleted) row in the table carries this key...
					{
						// the row does not exist man...
						EntityService service = new EntityService(ConnectionInfo);

						if (Command.Length > 0)
						{
							// at this point, we want to check the DB w/ the specified stored proc, by sending a message to the DB and getting a value back...
							Hashtable results = service.ExecuteAndReturn(string.Format ( "{0}:{1}" , Service, Command ), PrepareInputParams(row, colChangeEvents), new string[] {ReturnParamName});
							// Convert.ToInt16 throws when the returned count is above
							// Int16.MaxValue.
							int count = System.Convert.ToInt16(results[ReturnParamName]);

							if (count > 0) // i.e. we have found rows that match
								keyIsUnique = false;
						}
						else
						{
							// The database query builds its where-clause with bForMemorySet false,
							// so a DBNull value is not turned into IS NULL; only the in-memory
							// filter uses IS NULL.
							string selectFromString = string.Format("SELECT COUNT({0}) FROM {1} WHERE {2}", keySegments[0], SourceTableName, BuildWhereClause(keySegments, row, colChangeEvents, false));
							Hashtable results = service.ExecuteAndReturn(string.Format ( "{0}:{1}" , Service, selectFromString), new string[] {"NewDataTable"});
							DataTable returnTable = (DataTable)results["NewDataTable"];

							if ((int)returnTable.Rows[0][0] > 0)
							{
								keyIsUnique = false;
							}
						}
					}
				}

				if (keyIsUnique == false)
				{
					// The message is posted to the session message board before the throw, so
					// listeners see it even though the throw cancels the column change.
					RowColumnException exception = new RowColumnException(row, colChangeEvents.Column.ColumnName, "A unique key value is required", action);

					workingSet.MessageBoard(WorkingSetScope.Session).SendMessage(new MessageTypeDescriptor("Validator").Xml, exception);

					throw exception;
				}
			}
		}

		private bool IsKeyColumn(string columnName)
		{
			StringCollection keySegments = GetKeySegments();
			return keySegments.Contains(columnName);
		}

		private bool AllRequiredKeySegmentsAreSpecified(StringCollection keySegments, DataRow row, DataColumnChangeEventArgs colChangeEvents)
		{
			bool allSpecified = true;
			foreach (string keySegment in keySegments)
			{
				IDataField metaData = MetaDataTable[keySegment];
				if ((metaData != null && metaData.Required) || _additionalRequiredKeySegments.Contains(keySegment))
				{
					if (keySegment == colChangeEvents.Column.ColumnName)
					{
						if (colChangeEvents.ProposedValue == DBNull.Value || colChangeEvents.ProposedValue == null || colChangeEvents.ProposedValue.ToString().Length == 0)
							allSpecified = false;
					}
					else if (row[keySegment] == DBNull.Value || row[keySegment] == null || row[keySegment].ToString().Length == 0)
					{
						allSpecified = false;
					}
				}
			}
			return allSpecified;
		}

		private static bool KeyHasBeenModified(StringCollection keySegments, DataRow row, DataColumnChangeEventArgs colChangeEventArgs)
		{
			// A row with no Original version is new, so it is always checked against the database.
			if (!row.HasVersion(DataRowVersion.Original))
				return true; // a new row, always check against the actual datasource to see if the data already exists there

			bool keyModified = false;
			foreach (string keySegment in keySegments)
			{
				// For the column being changed, the proposed value is compared with the original,
				// because the row does not hold the new value yet.
				if (colChangeEventArgs != null && keySegment == colChangeEventArgs.Column.ColumnName)
				{
					if (!row[keySegment, DataRowVersion.Original].Equals(colChangeEventArgs.ProposedValue))
					{
						keyModified = true;
						break;
					}
					else
						continue;
				}
				if (!row[keySegment, DataRowVersion.Original].Equals(row[keySegment]))
				{
					keyModified = true;
					break;
				}
			}
			return keyModified;
		}

		const string stringFormat = "{0}='{1}'";
		const string formattedStringFormat = "({0}='{1}' OR {0}='{2}' OR {0}='{3}')";
		const string nonStringFormat = "{0}={1}";
		const string nullFormat = "{0} IS NULL";

		private string BuildWhereClause(StringCollection keySegments, DataRow currentRow, DataColumnChangeEventArgs colChangeEvents, bool bForMemorySet)
		{
			string colName = "";
			if (colChangeEvents != null)
				colName = colChangeEvents.Column.ColumnName;

			StringCollection segments = new StringCollection();
			foreach (string keySeg in keySegments)
			{
				if (keySeg == colName)
					segments.Add(BuildStatement(keySeg, currentRow, colChangeEvents.ProposedValue, bForMemorySet));
				else
					segments.Add(BuildStatement(keySeg, currentRow, currentRow[keySeg], bForMemorySet));
			}

			StringBuilder whereClause = new StringBuilder();
			foreach (string segment in segments)
			{
				if (whereClause.Length > 0)
				{
					whereClause.Append(" AND ");
				}
				whereClause.Append(segment);
			}


			return whereClause.ToString();
		}

		private string BuildStatement(string keySeg, DataRow currentRow, object value, bool bForMemorySet)
		{
			string whereClause = "";
			// bForMemorySet != false is the same as bForMemorySet being true.
			if (value == DBNull.Value && bForMemorySet != false)
			{
				whereClause = string.Format(nullFormat, keySeg);
			}
			else if (currentRow.Table.Columns[keySeg].DataType.Equals(Type.GetType("System.String")) || currentRow.Table.Columns[keySeg].DataType.Equals(Type.GetType("System.DateTime")))
			{
				// For formatted key fields the filter accepts the raw, unformatted or formatted
				// text, so a stored value in any of those forms matches. If formatting throws, the
				// filter falls back to an exact match on the raw value.
				if (Formatter.NeedsFormatting(SourceTableName, keySeg))
				{
					try
					{
						whereClause = string.Format(formattedStringFormat, 
													keySeg, 
													EscapeSingleQuotes(keySeg, currentRow, value.ToString()), 
													EscapeSingleQuotes(keySeg, currentRow, Formatter.UnformatText(SourceTableName, keySeg, value.ToString())), 
													EscapeSingleQuotes(keySeg, currentRow, Formatter.FormatText(SourceTableName, keySeg, value.ToString())));
					}
					catch
					{
						whereClause = string.Format(stringFormat, keySeg, EscapeSingleQuotes(keySeg, currentRow, value));
					}
				}
				else
				{
					whereClause = string.Format(stringFormat, keySeg, EscapeSingleQuotes(keySeg, currentRow, value));
				}
			}
			else
			{
				// The database takes no IS NULL, so an empty value is compared with the type's
				// default, as an empty string is with ''.
				if (value == DBNull.Value || value == null)
					value = Activator.CreateInstance(currentRow.Table.Columns[keySeg].DataType);
				whereClause = string.Format(nonStringFormat, keySeg, value);
			}
			return whereClause;
		}

		/// <summary>
		/// Doubling single quotes keeps string values valid inside the quoted literals of both the
		/// DataTable filter and the SQL text. DateTime values pass through unchanged.
		/// </summary>
		private static object EscapeSingleQuotes(string keySeg, DataRow currentRow, object value)
		{
			object returnObject = value;
			if (currentRow.Table.Columns[keySeg].DataType.Equals(Type.GetType("System.String")))
			{
				returnObject = value.ToString().Replace("'", "''");
			}
			return returnObject;
		}

		private Hashtable PrepareInputParams(DataRow currentRow, DataColumnChangeEventArgs colChangeEvent)
		{
			Hashtable inputParams = new Hashtable();
			foreach (object tableParam in ParameterMap.Keys)
			{
				string columnName = (string)tableParam;
				string paramName = (string)ParameterMap[tableParam];
				object value;

				if (colChangeEvent != null && colChangeEvent.Column.ColumnName == columnName)
				{
					value = colChangeEvent.ProposedValue;
				}
				else
				{
					value = currentRow[columnName];
				}

				// Formatted fields are sent to the command in their formatted form; a null value
				// here would throw on ToString.
				if (Formatter.NeedsFormatting(SourceTableName, tableParam.ToString()))
				{
					value = Formatter.FormatText(SourceTableName, tableParam.ToString(), value.ToString());
				}

				inputParams.Add(paramName, value);
			}
			return inputParams;
		}

		#endregion
		#region Agent Properties

		private MetaDataLoader _metaDataLoader;
		private FormattingService _formatter;
		private IConnectionInfo _connectionInfo;

		[Category("Agent properties")]
		[Description("Set the name of the data table to be found in the named data set or the working set if no data set is named.")]
		public string DataTableName
		{
			get { return _dataTableName; }
			set { _dataTableName = value; }
		}

		/// <summary>
		/// Optional. DataSetName
		/// </summary>
		[Description("Optional: Set the name of the data set to be found in the working set containing the specified data table.")]
		[Category("Agent properties")]
		public string DataSetName
		{
			get { return _dataSetName; }
			set { _dataSetName = value; }
		}
		[Description("Set the name of the source database table")]
		[Category("Agent properties")]
		public string SourceTableName
		{
			get { return _sourceTableName; }
			set { _sourceTableName = value; }
		}
		[Category("Agent properties")]
		[Browsable(false)]
		[Description("Name the columns that should form a unique ID for all records in the database table.  If none are specified, the primary key will be used.")]
		public StringCollection KeySegments
		{
			get { return _keySegments; }
		}

		[Category("Agent properties")]
		[Description("Name the columns that should form a unique ID for all records in the database table.  If none are specified, the primary key will be used.")]
		[Browsable(false)]
		public StringCollection AdditionalRequiredKeySegments
		{
			get { return _additionalRequiredKeySegments; }
		}

		[Category("Overrides")]
		[Description("Optional: Override the default behavior by specifying the service to use for determining uniqueness.")]
		public string Service
		{
			get { return _service; }
			// An empty or null value restores the default service rather than leaving the service
			// blank.
			set
			{
				if (value == null || value.Length == 0)
					_service = "RAW_DB_COMMANDS";
				else
					_service = value;
			}
		}
		[Description("Optional: Override the default behavior by specifying a command to issue to check for uniqueness.  This may help performance if the command evaluates to a stored procedure.")]
		[Category("Overrides")]
		public string Command
		{
			get { return _command; }
			set { _command = value; }
		}

		[Category("Overrides")]
		[Description("Optional: collection of colname -> paramname pairs that is used to specify parameters to pass into the specified service for the specified command")]
		public Hashtable ParameterMap
		{
			get { return _parameterMap; }
		}

		[Category("Overrides")]
		[Description("Optional: specify the name of the return parameter to get from the specified service for the specified command.  The return param is expected to be an integer that is the COUNT of rows matching the specified key.")]
		public string ReturnParamName
		{
			get { return _returnParamName; }
			set { _returnParamName = value; }
		}

		[Category("Agent Properties")]
		[Description("Enable/disable validation against the underlying database")]
		public bool InMemoryTableValidationOnly
		{
			get { return _inMemoryTableValidationOnly; }
			set { _inMemoryTableValidationOnly = value; }
		}
		#endregion

		#region Implementation

		private string _dataTableName = "";
		private string _dataSetName = "";
		private string _sourceTableName = "";
		private StringCollection _keySegments = new StringCollection();
		private StringCollection _additionalRequiredKeySegments = new StringCollection();
		private string _service = "RAW_DB_COMMANDS";
		private string _command = "";
		private System.Collections.Hashtable _parameterMap = new System.Collections.Hashtable();
		private string _returnParamName = "";
		bool _inMemoryTableValidationOnly = false;

		private StringCollection GetKeySegments()
		{
			// Explicit KeySegments take precedence over the primary key read from the metadata.
			if (KeySegments.Count > 0)
			{
				return KeySegments;
			}
			else
			{
				StringCollection retCollection = new StringCollection();
				MetaDataTable.GetPrimaryKeys(retCollection);

				return retCollection;
			}
		}

		private DataTable GetDataTable()
		{
			DataTable dt = null;

			ArgumentValidator.ValidateNonEmptyString(DataTableName, "DataTableName", GetType().ToString());

			if (DataSetName.Length > 0)
			{
				DataSet ds = (DataSet)workingSet.GetValue(DataSetName);
				dt = ds.Tables[DataTableName];
			}
			else
				dt = (DataTable)workingSet.GetValue(DataTableName);

			return dt;
		}

		private IMetaDataTable MetaDataTable
		{
			get
			{
				if (_metaDataLoader == null)
					_metaDataLoader = new MetaDataLoader();
				return _metaDataLoader.GetMetaData(SourceTableName, MetaDataLoader.ConnectionType.Both);
			}
		}

		private FormattingService Formatter
		{
			get
			{
				if (_formatter == null)
					_formatter = new FormattingService();
				return _formatter;
			}
		}

		private IConnectionInfo ConnectionInfo
		{
			get 
			{
				if (_connectionInfo == null)
				{
					_connectionInfo = EntityService.GetDefaultConnection(workingSet);
					AccountingConnectionInfo info = _connectionInfo as AccountingConnectionInfo;
					if (info != null)
					{
						// The connection is cloned before the rls flag is cleared, so the default
						// connection in the working set keeps its own setting.
						info = info.Clone() as AccountingConnectionInfo;
						_connectionInfo = info;
						info.SetFlag("rls", false);
					}
				}
				return _connectionInfo;
			}
		}
		#endregion
	}
}
