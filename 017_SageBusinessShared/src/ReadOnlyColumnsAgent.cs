using System;
using System.Data;
using System.ComponentModel;
using Sage.Business.AOF;
using Sage.Diagnostics;
using Sage.AOF;
using System.Collections.Specialized;

namespace Sage.Business.Shared
{
	/// <summary>
	/// An Agent which sets specified column to read-only.
	/// </summary>
	/// <example>
	/// This example sets the FirstName field to readonly:
	/// <code>
	///		<ui:Behavior ID="readOnlyColumn_Disabled" TargetAssembly="Sage.Business.Shared" Class="Sage.Business.Shared.ReadOnlyColumnsAgent" DataSetWorkingSetName="DisplayConsoleDataSet" DataTableName="ContactView">
	///			<ReadOnlyColumns>
	///				<String>FirstName</String>
	///			</ReadOnlyColumns>
	///		</ui:Behavior>
	/// </code>
	/// </example>
	[Description("Sets specified column to read-only"), Category("Business")]
	public class ReadOnlyColumnsAgent : Agent
	{
		private string _sDataSetName = "";
		private string _sDataTableName = "";
		private StringCollection _scReadOnlyColumns = new StringCollection();

		/// <summary>
		/// Constructor.
		/// </summary>
		public ReadOnlyColumnsAgent()
			: base()
		{
		}

		/// <summary>
		/// Overridden method that gets called on behavior activation
		/// </summary>
		protected override void OnActivate()
		{
			// A table that cannot be found makes this a no-op.
			DataTable dt = GetTable();
			if (dt != null)
			{
				foreach (string columnName in _scReadOnlyColumns)
				{
					// Each listed column must exist in the table; an unknown name gives a null
					// column and throws.
					dt.Columns[columnName].ReadOnly = true;
				}
			}
		}

		#region Properties

		/// <summary>
		/// Gets or sets the name of the dataset in working set that contains the table to modify.
		/// </summary>
		public string DataSetWorkingSetName
		{
			get { return _sDataSetName; }
			set { _sDataSetName = value; }
		}

		/// <summary>
		/// Gets or sets the name of the table to modify.
		/// </summary>
		public string DataTableName
		{
			get { return _sDataTableName; }
			set { _sDataTableName = value; }
		}

		/// <summary>
		/// Gets the collection of column names to set read-only.
		/// </summary>
		public StringCollection ReadOnlyColumns
		{
			get { return _scReadOnlyColumns; }
		}

		#endregion

		#region Helper methods

		/// <summary>
		/// Gets the table specified in the DataSetName and DataTableName properties.
		/// </summary>
		/// <returns></returns>
		private DataTable GetTable()
		{
			return GetDataSetDataTable(this.DataSetWorkingSetName, this.DataTableName);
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
			// A name missing from the working set, or an empty name, is treated as not found
			// rather than raising an error.
			if (sWSDSName != null && sWSDSName.Length > 0 && this.workingSet.Contains(sWSDSName))
			{
				ds = (DataSet)this.workingSet.GetValue(sWSDSName);
			}
			if (ds != null && sDTName != null && sDTName.Length > 0 && ds.Tables.Contains(sDTName))
			{
				dt = ds.Tables[sDTName];
			}
			// If the table is not found in the dataset, the table name is looked up as a working
			// set key of its own.
			if (dt == null && sDTName != null && sDTName.Length > 0 && 
				this.workingSet.Contains(sDTName))
			{
				dt = (DataTable)this.workingSet.GetValue(sDTName);
			}
			return dt;
		}

		#endregion
	}
}
