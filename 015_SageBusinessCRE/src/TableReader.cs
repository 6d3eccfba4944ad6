using System;
using System.Data;

using Sage.Data.AOF;
using Sage.Diagnostics;
using Sage.AOF;

namespace Sage.Business.CRE
{
	/// <summary>
	/// Works with a Move MetaData class to read all tables
	/// </summary>
	/// 
	internal class TableReader
	{
		/// <summary>
		/// The Move MetaData class
		/// </summary>
		private MoveMetaData _data = null ;
		/// <summary>
		/// The DataAccessor to read tables
		/// </summary>
		private DataAccessor _dataAccessor = null ;
		/// <summary>
		/// Command type to use when executing commands
		/// </summary>
		private TableMetaData.CommandType _commandType =  TableMetaData.CommandType.Source ;
		/// <summary>
		/// The active tables being read
		/// </summary>
		private DataSet _active = new DataSet();
		/// <summary>
		/// Controls the validation failure report
		/// </summary>
		private ValidationFailureHelper _validationFailureHelper = null ;

		/// <summary>
		/// Creates a new TableReader object
		/// </summary>
		public TableReader(DataAccessor dataAccessor, TableMetaData.CommandType commandType, MoveMetaData data, ISectionWithLines validationFailures)
		{
			// save the input values
			_dataAccessor = dataAccessor ;
			// The command type is stored but no step of this reader uses it; every read goes
			// through the data accessor as given.
			_commandType = commandType ;
			_data = data ;
			// setup the validation helper
			_validationFailureHelper = new ValidationFailureHelper(validationFailures) ;
		}

		/// <summary>
		/// Reads the primary table
		/// </summary>
		public void ReadPrimaryTable(out DataTable table)
		{
			PerfTimer timer = new PerfTimer(PerfTimer.OutputType.Minutes) ;
			timer.Start() ;

			// Assigned before the read so the out parameter is set even if ReadDataTable throws.
			table = null ;
			// read the primary data table
			table = ReadDataTable((string)null, _data.Command, (WorkingSet)null) ;
			// set the table name
			table.TableName = _data.TableName ;
			// set the primary key
			table.PrimaryKey = DataSetHelper.PrimaryKey(_data.GetTable(table.TableName), table) ;

			VerboseTrace.WriteLine(this, "Read primary data table in {0} seconds.", timer.TotalTime) ;
		}

		/// <summary>
		/// Recursive function to read and validate records from other tables.
		/// </summary>
		public bool ReadAndValidateRelatedTables(TableMetaData tableData, DataRow row, DataSet insertDataSet, DataSet deleteDataSet)
		{
			// add the row to the active dataset
			DataSetHelper.AddRowToDataSet(tableData, row, _active, true) ;

			// validate the row
			bool status = ValidateRow(tableData, row) ;
			// A row that fails validation is not searched for related records, is never added to
			// the insert or delete sets, and gets no context line of its own because AddFailure
			// already described it.
			if (status == true)
			{
				// read and validdate all the related records
				// if something isn't validate - status will be false
				status = ReadAndValidateRelatedRecords(tableData, row, insertDataSet, deleteDataSet) ;
				// Order matters here: children are added to the insert and delete sets before
				// their parent, and the transformer's extra rows go in before the row itself.
				if (status == true)
				{
					// proceed with the transform & adds
					// add the row to the delete dataset
					DataSetHelper.AddRowToDataSet(tableData, row, deleteDataSet, false) ;
					// transform and add the row to the appropriate insert data set
					TransformRow(tableData, row, insertDataSet) ;
					// now add this row to the insert dataset
					DataSetHelper.AddRowToDataSet(tableData, row, insertDataSet, true) ;
				}
				else
				{
					// record information about where the validate failure occured
					string description = GetDescription(tableData, row) ;
					// Each level that unwinds from a failure adds one context line above the
					// failure, so the journal reads from the outermost record down to the failing
					// one.
					if (description != string.Empty)
						_validationFailureHelper.AddContext(description) ;
				}
			}
			// clean up the active data set
			DataSetHelper.RemoveRowFromDataSet(tableData, row, _active) ;

			return status ;
		}

		/// <summary>
		/// Reads a related table
		/// </summary>
		private bool ReadAndValidateRelatedRecords(TableMetaData parentTableData, DataRow row, DataSet insertDataSet, DataSet deleteDataSet)
		{
			// Starts true so a table with no related tables, or related tables with no rows,
			// counts as valid. The first failure stops both loops and leaves later related tables
			// unread.
			bool status = true ;
			// iterate on the related tables
			for (int x = 0; x < parentTableData.NumberOfRelatedTables() && status != false; x++)
			{
				// get the related table information
				RelatedTableMetaData relatedTableMetaData = parentTableData.GetRelatedTable(x) ;
				// Related rows are validated and transformed with the metadata looked up by this
				// name, not with the related-table entry itself.
				string tableName = relatedTableMetaData.TableName ;

				// get the related table information
				DataTable relatedRecords = ReadDataTable(relatedTableMetaData, row) ;

				// get the table meta data
				TableMetaData tableMetaData = _data.GetTable(tableName) ;
				// iterate on all the rows
				for (int i = 0 ; i < relatedRecords.Rows.Count && status != false ;i++)
				{	
					// skip this row if it has already been moved into the insertdataset
					bool skip = SkipRow(tableMetaData, relatedRecords.Rows[i], insertDataSet) ;
					// A row is skipped when it is already in the insert set or is an ancestor
					// still being processed in the active set; the second case stops endless
					// recursion on cyclic relations.
					if (skip == false)
					{
						// add row to "active" dataset  - successfully validated rows get added to "active" data to check for potential infinite recursion
						DataSetHelper.AddRowToDataSet(tableMetaData, relatedRecords.Rows[i], _active, true) ;
						// validate the read row
						status = ValidateRow(tableMetaData, relatedRecords.Rows[i]) ;

						// if the row validated, process it
						if (status == true)
						{
							// read and validdate all the related records
							// if something isn't validate - status will be false
							status = ReadAndValidateRelatedRecords(tableMetaData, relatedRecords.Rows[i], insertDataSet, deleteDataSet) ;
							if (status == true)
							{
								// proceed with the transform & adds
								// add the row to the delete dataset
								DataSetHelper.AddRowToDataSet(tableMetaData, relatedRecords.Rows[i], deleteDataSet, false) ;
								// transform and add the row to the appropriate insert data set
								TransformRow(tableMetaData, relatedRecords.Rows[i], insertDataSet) ;
								// now add this row to the insert dataset
								DataSetHelper.AddRowToDataSet(tableMetaData, relatedRecords.Rows[i], insertDataSet, true) ;
							}
							else
							{
								// record information about where the validate failure occured
								string description = GetDescription(tableMetaData, relatedRecords.Rows[i]) ;
								if (description != string.Empty)
									_validationFailureHelper.AddContext(description) ;
							}
						}
						// clean up the active data set
						DataSetHelper.RemoveRowFromDataSet(tableMetaData, relatedRecords.Rows[i], _active) ;
					}
					else
					{
						// Skipped rows fall back to their first column when no descriptor gives a
						// description, so the trace line is never blank.
						string description = GetDescription(tableMetaData, relatedRecords.Rows[i]) ;
						if (description == string.Empty)
							description = relatedRecords.Rows[i][0].ToString() ;
						InfoTrace.WriteLine(this, string.Format("Row skipped: {0}", description)) ;
					}
				}
			}
			return status ;
		}

		/// <summary>
		/// Does:
		///		1. Checks to see if the row has already been added to the #InsertDataSet.  
		///			If this is true, skip validated since it has already been successfully transformed.
		/// </summary>
		/// <returns>True if this row has already been processed</returns>
		private bool SkipRow(TableMetaData tableData, DataRow row, DataSet insertDataSet)
		{
			// check to see if it has already been transformed
			bool rowExists = DataSetHelper.FindRowInDataSet(tableData, row, insertDataSet, out DataRow existing) ;
			// if this row has already been transformed, skip it
			if (rowExists == false)
				rowExists = DataSetHelper.FindRowInDataSet(tableData, row, _active, out existing) ;

			// True when the row is found in either the insert set or the active set.
			return rowExists ;
		}

		/// <summary>
		/// Validates a record
		/// </summary>
		private bool ValidateRow(TableMetaData tableData, DataRow row)
		{
			// if validation was successful return true, otherwise return false
			bool status = true ;
			// if we have a table validator agent
			if (tableData != null)
			{
				// With no metadata or no validator, every row is treated as valid.
				IAgent agent = tableData.Validator ;
				if (agent != null)
				{
					// setup a timer
					PerfTimer timer = new PerfTimer(PerfTimer.OutputType.Minutes) ;
					timer.Start() ;

					// setup the workingset
					WorkingSet workingSet = new WorkingSet() ;

					// put the data row into the working set
					workingSet.AddValue(TableConstants.RowDataRow, row) ;
					// add the move data parameter list
					workingSet.AddValue(TableConstants.RowIMoveData, _data.MoveData) ;

					// call the descriptor
					agent.Activate(workingSet) ;

					// The validator must always set the is-valid value; a missing or non-boolean
					// value fails the cast and throws.
					status = (bool)workingSet.GetValue(TableConstants.RowRowIsValid) ;
					if (status == false)
					{
						string message = (string)workingSet.GetValue(TableConstants.RowFailureMessage) ;
						string description = GetDescription(tableData, row) ;

						// AddFailure rejects an empty message or description, so a failing
						// validator must supply a message and the table needs a descriptor.
						_validationFailureHelper.AddFailure(message, description) ;
					}

					VerboseTrace.WriteLine(this, "Validated {0} in {1} seconds.", GetDescription(tableData, row), timer.TotalTime) ;
				}
			}
			return status ;
		}

		/// <summary>
		/// Transforms a row.  Determines what dataset to put the transformed row into
		/// </summary>
		private void TransformRow(TableMetaData tableData, DataRow row, DataSet insertDataSet)
		{
			// if we have a table transformer agent
			if (tableData != null)
			{
				// With no transformer, only the row itself is added to the insert set; the extra
				// rows come only from a transformer.
				IAgent agent = tableData.Transformer ;
				if (agent != null)
				{
					// setup a timer
					PerfTimer timer = new PerfTimer(PerfTimer.OutputType.Minutes) ;
					timer.Start() ;

					// setup the workingset
					WorkingSet workingSet = new WorkingSet() ;

					// put the data row into the working set
					workingSet.AddValue("DataRow", row) ;
					// add the data set where the transforms should be added
					workingSet.AddValue("InsertDataSet", new DataSet()) ;
					// add the move data parameter list
					workingSet.AddValue("IMoveData", _data.MoveData) ;
					
					// call the Data Transform agent
					agent.Activate(workingSet) ;

					// update #InsertDataSet
					UpdateDataSets(insertDataSet, workingSet) ;

					VerboseTrace.WriteLine(this, "Transformed {0} in {1} seconds.", GetDescription(tableData, row), timer.TotalTime) ;
				}
			}
		}

		/// <summary>
		/// Determines a description for a row of data
		/// </summary>
		/// <param name="tableData"></param>
		/// <param name="row"></param>
		/// <returns></returns>
		public string GetDescription(TableMetaData tableData, DataRow row)
		{
			// start with the default description
			string description = string.Empty ;
			// Returns an empty string when there is no metadata or no descriptor; callers test for
			// that to decide whether to log context.
			if (tableData != null)
			{
				// if we have a descriptor, use it to describe the row
				IAgent descriptor = tableData.Descriptor ;
				if (descriptor != null)
				{
					// setup the workingset
					WorkingSet workingSet = new WorkingSet() ;
					// put the data row into the working set
					workingSet.AddValue("DataRow", row) ;
					// call the descriptor
					descriptor.Activate(workingSet) ;
					// retrieve the description
					description = (string)workingSet.GetValue("Description") ;
				}
			}
			// return the description
			return description ;
		}

		/// <summary>
		/// Updates the insert dataset with the information contained in the workingset
		/// </summary>
		private void UpdateDataSets(DataSet insertDataSet, WorkingSet workingSet)
		{
			// get the update dataset - This is how a move developer returns the transformed rows
			DataSet tempDataSet = (DataSet)workingSet.GetValue("InsertDataSet") ;
			// iterate on all dependent tables
			for (int tableIndex = 0 ; tableIndex < tempDataSet.Tables.Count; tableIndex++)
			{
				// get each table
				DataTable table = tempDataSet.Tables[tableIndex] ;
				// get the table name
				string tableName = table.TableName ;
				// get the meta data associated with this table
				TableMetaData tableData = _data.GetTable(tableName) ;
				// iterate on the rows
				for (int rowIndex = 0 ; rowIndex < table.Rows.Count ; rowIndex++)
				{
					// add the row to the insert dataset
					DataSetHelper.AddRowToDataSet(tableData, table.Rows[rowIndex], insertDataSet, true) ;
				}
			}
		}

		/// <summary>
		/// Reads a table from the database
		/// </summary>
		private DataTable ReadDataTable(RelatedTableMetaData tableData, DataRow row) 
		{
			PerfTimer timer = new PerfTimer(PerfTimer.OutputType.Minutes) ;
			timer.Start() ;

			DataTable table = null ;
			// A command agent takes precedence over the command group and name; it gets the data
			// accessor and the parent row and must return a DataTable.
			if(tableData.UseCommandAgent()) 
			{
				// use the object model
				IAgent commandAgent = tableData.CommandAgent ;
				WorkingSet commandAgentWorkingSet = new WorkingSet();
				commandAgentWorkingSet.AddValue(TableConstants.CommandDataAccessor, _dataAccessor);
				commandAgentWorkingSet.AddValue("DataRow", row);
				commandAgent.Activate(commandAgentWorkingSet);

				table = (DataTable) commandAgentWorkingSet.GetValue(TableConstants.CommandDataTable);
				if(table == null) 
					throw new ApplicationException("Error: the command agent did not return a DataTable");
			}
			else 
			{
				// use the xml document
				WorkingSet parameters = null ;
				// Parameters are built from the parent row only when the related table declares
				// any, so a parameterless command receives no parameters entry.
				if (tableData.ContainsParameters() == true)
					parameters = tableData.Parameters(row) ;

				table = ReadDataTable(tableData.CommandGroup, tableData.CommandName, parameters) ;
			}

			VerboseTrace.WriteLine(this, "Read table {0} in {1} seconds.", tableData.TableName, timer.TotalTime) ;

			return table ;
		}

		/// <summary>
		/// Uses the Sage.Business.CRE.ReadTableAgent to read an object model via a Data Component
		/// </summary>
		private DataTable ReadDataTable(string commandGroup, string commandName, WorkingSet parameters) 
		{
			string dataTableName = TableConstants.CommandDataTable;
			string dataAccessorName = TableConstants.CommandDataAccessor;

			IAgent localReadAgent = new ReadTableAgent();
			WorkingSet localWorkingSet = new WorkingSet();
			// the working set had a data accessor object
			localWorkingSet.AddValue(dataAccessorName, _dataAccessor);
			// The primary table read passes a null group, so the group entry is left out of the
			// working set.
			if(commandGroup != null) 
				localWorkingSet.AddValue(TableConstants.CommandGroup, commandGroup);
			localWorkingSet.AddValue(TableConstants.CommandName, commandName);
			if (parameters != null)
				localWorkingSet.AddValue("Parameters", parameters);
			//Activate the read object from the object model
			localReadAgent.Activate(localWorkingSet);  //ReadTableAgent
			//return the result from database
			return (System.Data.DataTable) localWorkingSet.GetValue(dataTableName);
		}
	}
}
