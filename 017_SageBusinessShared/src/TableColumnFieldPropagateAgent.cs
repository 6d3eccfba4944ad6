using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using Sage.AOF;
using Sage.Business.AOF;
using Sage.Diagnostics;

namespace Sage.Business.Shared
{
	/// <summary>
	///An Agent that propagates changed values from one table column to other columns.
	/// </summary>
	/// <example>
	/// This will propagate changes from the "dataTable" field to the ViewData table in workingset.
	/// The new values will be placed in the "Value" field.
	/// <code>
	///	<ui:Behavior ID="behavior_Core_UISettings_25_SettingValue_Propagate" TargetAssembly="Sage.Business.Shared" Class="Sage.Business.Shared.TableColumnFieldPropagateAgent">
	///		<SourceDataSetWorkingSetName>workingSet</SourceDataSetWorkingSetName>
	///		<SourceDataTableName>dataTable</SourceDataTableName>
	///		<DestinationDataSetWorkingSetName>workingSet</DestinationDataSetWorkingSetName>
	///		<DestinationDataTableName>ViewData</DestinationDataTableName>
	///		<ColumnMappingTable>
	///			<property name="SettingValue">Value</property>
	///	</ColumnMappingTable>
	///	</ui:Behavior>
	///	<ui:Binding Behavior="behavior_Core_UISettings_25_SettingValue_Propagate" Hookup="Activated" EventSource="workingSet" />
	/// </code>
	/// </example>
	[Description("Propagates changed values from one table column to another")]
	[Category("Business")]
	public class TableColumnFieldPropagateAgent : Agent
	{
		private string _sourceDataSetName = "";
		private string _sourceDataTableName = "";
		private string _destinationDataSetName = "";
		private string _destinationDataTableName = "";
		private Hashtable _sourceDestinationMapper = null;

		/// <summary>
		/// Constructor.
		/// </summary>
		public TableColumnFieldPropagateAgent()
			: base()
		{
		}

		/// <summary>
		/// Overridden method that gets called on behavior activation
		/// </summary>
		protected override void OnActivate()
		{
			DataTable dt = GetSourceTable();
			if (dt != null)
			{
				// A handler is added on every activation; activating twice makes each change
				// propagate twice.
				dt.ColumnChanged += new DataColumnChangeEventHandler(sourceDataTable_ColumnChanged);
			}
		}

		#region Properties

		/// <summary>
		/// Gets or sets the dataset working set name that contains the source table.
		/// </summary>
		public string SourceDataSetWorkingSetName
		{
			get { return _sourceDataSetName; }
			set { _sourceDataSetName = value; }
		}

		/// <summary>
		/// Gets or sets the source table name.
		/// </summary>
		public string SourceDataTableName
		{
			get { return _sourceDataTableName; }
			set { _sourceDataTableName = value; }
		}

		/// <summary>
		/// Gets or sets the dataset working set name that contains the destination table.
		/// </summary>
		/// <value></value>
		public string DestinationDataSetWorkingSetName
		{
			get { return _destinationDataSetName; }
			set { _destinationDataSetName = value; }
		}

		/// <summary>
		/// Gets or sets the destination table name.
		/// </summary>
		/// <value>The name of the destination table.</value>
		public string DestinationDataTableName
		{
			get { return _destinationDataTableName; }
			set { _destinationDataTableName = value; }
		}

		/// <summary>
		/// Gets or sets the column mapping table.
		/// This is used to map columns in the source table to destination table columns.
		/// </summary>
		/// <value>The column mapping table.</value>
		public Hashtable ColumnMappingTable
		{
			get { return _sourceDestinationMapper; }
			set { _sourceDestinationMapper = value; }
		}

		#endregion

		#region Helper methods

		/// <summary>
		/// Gets the source table
		/// </summary>
		/// <returns></returns>
		private DataTable GetSourceTable()
		{
			return GetDataSetDataTable(this.SourceDataSetWorkingSetName, this.SourceDataTableName);
		}

		/// <summary>
		/// Gets the destination table.
		/// </summary>
		/// <returns></returns>
		private DataTable GetDestinationTable()
		{
			return GetDataSetDataTable(this.DestinationDataSetWorkingSetName, this.DestinationDataTableName);
		}

		/// <summary>
		/// Gets the specified table in the specified dataset from the working set.
		/// <remarks>
		/// This code checks to see if the passed in dataset name exists in working set and then
		/// checks to see if the passed in datatable name is in that dataset.
		/// If it doesn't exist in the specified dataset it will check working set for the specified 
		/// table to handle the corner case where the table is in the working set but the dataset is not.
		/// </remarks>
		/// </summary>
		/// <param name="sWSDSName">The dataset that should be in workingset and contain the specified table.</param>
		/// <param name="sDTName">The name of the table to return.</param>
		/// <returns>The specified DataTable or null.</returns>
		private DataTable GetDataSetDataTable(string sWSDSName, string sDTName)
		{
			DataTable dt = null;
			DataSet ds = null;
			if (sWSDSName != null && sWSDSName.Length > 0 && this.workingSet.Contains(sWSDSName))
			{
				ds = (DataSet)this.workingSet.GetValue(sWSDSName);
			}
			if (ds != null && sDTName != null && sDTName.Length > 0 && ds.Tables.Contains(sDTName))
			{
				dt = ds.Tables[sDTName];
			}
			if (dt == null && sDTName != null && sDTName.Length > 0 && 
				this.workingSet.Contains(sDTName))
			{
				dt = (DataTable)this.workingSet.GetValue(sDTName);
			}
			return dt;
		}

		/// <summary>
		/// Perform the work required when a column changes in the source table.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void sourceDataTable_ColumnChanged(object sender, DataColumnChangeEventArgs e)
		{
			// ColumnMappingTable must be set before any column change occurs, since a null table
			// throws here.
			if (ColumnMappingTable.Contains(e.Column.ColumnName))
			{
				string destinationColumnName = (string)ColumnMappingTable[e.Column.ColumnName];
				// The destination table is looked up again on each change, so the latest working
				// set contents are used.
				DataTable destinationTable = GetDestinationTable();
				// The mapped destination column must exist, otherwise reading ReadOnly throws.
				if (destinationTable != null && !(destinationTable.Columns[destinationColumnName].ReadOnly))
				{
					// Only the first destination row receives the value, and the table must have
					// at least one row. ProposedValue is the new value, the one that caused the
					// change event.
					destinationTable.Rows[0][destinationColumnName] = e.ProposedValue;
					destinationTable.Rows[0].EndEdit();
				}
			}
		}

		#endregion

	}
}
