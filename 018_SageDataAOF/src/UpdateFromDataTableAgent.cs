using System.Data;
using System.ComponentModel;

namespace Sage.Data.AOF
{
	/// <summary>
	/// Updates the source database with the given data set.
	/// </summary>
	[CategoryAttribute("Data"), DescriptionAttribute("Updates the underlying database with data from a given data set based on a select statement originally issued to access the data")]
	public class UpdateFromDataTableAgent : DataAgentBase
	{
		#region DataAgentBase overrides
		protected override void OnActivate() 
		{
			Diagnostics.ArgumentValidator.ValidateNonEmptyString(this.CommandGroup, "CommandGroup", this.GetType().Name);
			Diagnostics.ArgumentValidator.ValidateNonEmptyString(this.Command, "Command", this.GetType().Name);
			Diagnostics.ArgumentValidator.ValidateNonEmptyString(this.DataTableName, "DataTableName", this.GetType().Name);

			base.OnActivate();

			DataTable myDataTable = null;
			// When DataSetName is given, the table is looked up inside that dataset by name.
			// Otherwise it is read directly from the working set under DataTableName.
			if (this.DataSetName.Length > 0)
			{
				DataSet workingDataSet = (DataSet)this.workingSet.GetValue(this.DataSetName);
				// Tables[name] returns null when the dataset has no such table. That null is
				// passed straight to the update.
				myDataTable = workingDataSet.Tables[this.DataTableName];
			}
			else
			{
				myDataTable = (DataTable)this.workingSet.GetValue(this.DataTableName);
			}

			// Impose update
			Accessor.UpdateFromDataTable(this.CommandGroup, this.Command, myDataTable, this.workingSet);
		}
		#endregion


		#region Properties
		/// <summary>
		/// The command group on which the command will be issued
		/// </summary>
		[DescriptionAttribute("The command group on which the command will be issued")]
		public string CommandGroup
		{
			get {return _commandGroup;}
			set {_commandGroup = value;}
		}


		/// <summary>
		/// The Data Tier <code>Command</code> to issue in the specified <code>CommandGroup</code>
		/// </summary>
		[DescriptionAttribute("The data tier command to issue in the specified command group")]
		public string Command
		{
			get {return _command;}
			set {_command = value;}
		}



		/// <summary>
		/// Get or set the name of the data set that will be obtained from the working set on activation.
		/// </summary>
		[DescriptionAttribute("Optional: The name of the data set to be obtained from the working set on activation.")]
		public string DataSetName
		{
			get {return _dataSetName;}
			set {_dataSetName = value;}
		}


		/// <summary>
		/// Get the name of the data data table that will be obtained from the data set or working set on activation.
		/// </summary>
		[DescriptionAttribute("The name of the data data table to be obtained from the data set or working set on activation.")]
		public string DataTableName
		{
			get {return _dataTableName;}
			set {_dataTableName = value;}
		}
		#endregion

		#region Members
		private string _commandGroup = "";
		private string _command = "";
		private string _dataSetName = "";
		private string _dataTableName = "";
		#endregion
	}
}
