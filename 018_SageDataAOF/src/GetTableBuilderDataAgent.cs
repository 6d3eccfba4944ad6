using System.Data;
using System.ComponentModel;
using System.Globalization;
using Sage.AOF;

namespace Sage.Data.AOF
{
	#region GetTableBuilderDataAgent
	/// <summary>
	/// Creates a DataTable with the given columns.
	/// </summary>
	[CategoryAttribute("Data"), DescriptionAttribute("Creates an empty dataset for the given column collection")]
	public class GetTableBuilderDataAgent : Agent
	{
		#region Members
		private DataColumn[] _resultingTableColumns;
		private object[] _initialRowColumnValues;
		private string _resultingTableName = "NewDataTable";
		private string _parentDataSetName = "";
		#endregion


		#region Constructors
		public GetTableBuilderDataAgent() {}
		#endregion


		#region Agent overrides
		/// <summary>
		/// This agent derives from Agent, not DataAgentBase, so it never touches a connection or
		/// transaction.
		/// </summary>
		protected override void OnActivate() 
		{
			#region Parameter Validation
			Diagnostics.ArgumentValidator.ValidateNonEmptyString(this.ResultingTableName, "ResultingTableName", this.GetType().Name);
			Diagnostics.ArgumentValidator.ValidateNonNullReference(this.ResultingTableColumns, "ResultingTableColumns", this.GetType().Name);
			// At least one column is required. An empty array fails validation here.
			Diagnostics.ArgumentValidator.ValidateMinIntegerValue(this.ResultingTableColumns.Length, "ResultingTableColumns.Length", this.GetType().Name, 1);
			if (ParentDataSetName.Length > 0) {
				// Unlike GetDataAgent, this agent never creates the parent dataset. It must
				// already be in the working set.
				Diagnostics.ArgumentValidator.ValidateNonNullReference(this.workingSet.GetValue(this.ParentDataSetName), "ParentDataSet", this.GetType().Name);
			}
			#endregion

			// Create the datatable and add the columns to it
			DataTable dataTable = new DataTable(this.ResultingTableName);
			dataTable.Locale = CultureInfo.CurrentCulture;
			// The given DataColumn objects are added themselves. A column already owned by another
			// table makes AddRange throw, so reusing this agent's column array across runs fails.
			dataTable.Columns.AddRange(ResultingTableColumns);
			// When set, the values must match the column count and types, or Rows.Add throws.
			if (InitialRowColumnValues != null)
				dataTable.Rows.Add(InitialRowColumnValues);

			if (this.ParentDataSetName.Length > 0)
			{
				DataSet dataSet = (DataSet)this.workingSet.GetValue(this.ParentDataSetName);
				dataSet.Tables.Add(dataTable);
			}
			else
			{
				workingSet.AddValue(this.ResultingTableName, dataTable);
			}
		}
		#endregion


		#region Properties
		/// <summary>
		/// The name of the DataTable that will is created by this agent.  This will be used
		/// as the name of the table in the working set if a <code>ParentDataSetName</code> is not specified.
		/// </summary>
		[DescriptionAttribute("The name of the DataTable that is created by this command.  This will be used as the name of the table in the ParentDataSet or working set if no parent data set is specified.")]
		public string ResultingTableName
		{
			get {return _resultingTableName;}
			set {_resultingTableName = value;}
		}


		/// <summary>
		/// Get the Resulting Table Columns that will be added to the table
		/// </summary>
		[DescriptionAttribute("A collection of data columns that will be added to the table")]
		public DataColumn[] ResultingTableColumns
		{
			get { return _resultingTableColumns; }
			set { _resultingTableColumns = value; }
		}


		/// <summary>
		/// Optional: The name of the parent data set(in the working set) to which the resulting table will be added.
		/// If not unspecified, the table itself will be returned in the working set.
		/// </summary>
		[DescriptionAttribute("Optional: The name of the parent data set (in the working set) to which the resulting table will be added.  If the data set does not exist in the working set, it will be created.  If not unspecified, the table itself will be returned in the working set.")]
		public string ParentDataSetName
		{
			get { return _parentDataSetName; }
			set { _parentDataSetName = value; }
		}

		/// <summary>
		/// Get or set the first row's columns values
		/// </summary>
		[DescriptionAttribute("Optional: Get or set the initial row's column values (no rows will be created if not set)")]
		public object[] InitialRowColumnValues
		{
			get { return _initialRowColumnValues; }
			set { _initialRowColumnValues = value; }
		}
		#endregion
	}
	#endregion
}
