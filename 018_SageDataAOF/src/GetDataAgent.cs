using System;
using System.Data;
using System.ComponentModel;
using System.Globalization;

namespace Sage.Data.AOF
{
	#region GetDataAgent
	/// <summary>
	/// Gets a DataTable for the specified command and command group.
	/// </summary>
	[DescriptionAttribute("Gets a DataTable from the underlying DataAccessor for the specified command and commandGroup"), 
	CategoryAttribute("Data")]
	public class GetDataAgent : DataAgentBase
	{
		#region Members
		private string _commandGroup = "";
		private string _command = "";
		private string _resultingTableName = "NewDataTable";
		private string _parentDataSetName = "";
		#endregion

		#region Constructors
		public GetDataAgent() {}
		#endregion

		#region DataAgentBase overrides
		protected override void OnActivate() 
		{
			#region Parameter Validation
			Diagnostics.ArgumentValidator.ValidateNonEmptyString(this.CommandGroup, "CommandGroup", this.GetType().Name);
			Diagnostics.ArgumentValidator.ValidateNonEmptyString(this.Command, "Command", this.GetType().Name);
			Diagnostics.ArgumentValidator.ValidateNonEmptyString(this.ResultingTableName, "ResultingTableName", this.GetType().Name);
			#endregion

			base.OnActivate();
			DataTable result = this.Accessor.GetDataTable(this.CommandGroup, this.Command, this.workingSet);
			// The table is renamed before it is placed anywhere, so the dataset and working-set
			// entries use ResultingTableName.
			result.TableName = this.ResultingTableName;

			if (this.ParentDataSetName.Length > 0)
			{
				// Add the table to the required dataset, removing from a old dataset if required
				RemoveTableFromParentDataSet(result);

				// The parent dataset is created on first use, so several GetDataAgents can fill
				// one dataset.
				if (!this.workingSet.Contains(this.ParentDataSetName))
				{
					DataSet dataSet = new DataSet(this.ParentDataSetName);
					dataSet.Locale = CultureInfo.CurrentCulture;
					workingSet.AddValue(this.ParentDataSetName, dataSet);
				}

				// Get the dataset
				DataSet tmpSet = (DataSet)workingSet.GetValue(this.ParentDataSetName);
				// Add table
				tmpSet.Tables.Add(result);

			}
			else
			{
				// AddValue is used rather than SetValue, so a table name already in the working
				// set may conflict on a second run.
				workingSet.AddValue(this.ResultingTableName, result);
			}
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
		/// The name of the DataTable that will result from the call to the data tier.  This will be used
		/// as the name of the table in the working set if a <code>ParentDataSetName</code> is not specified.
		/// </summary>
		[DescriptionAttribute("The name of the DataTable that is returned from the call to the data tier.  This will be used as the name of the table in the ParentDataSet or working set if no parent data set is specified.")]
		public string ResultingTableName
		{
			get {return _resultingTableName;}
			set {_resultingTableName = value;}
		}


		/// <summary>
		/// The name of the parent data set(in the working set) to which the resulting table will be added.
		/// If the data set does not exist in the working set, it will be created.  If not unspecified, the 
		/// table itself will be returned in the working set.
		/// </summary>
		[DescriptionAttribute("The name of the parent data set (in the working set) to which the resulting table will be added.  If the data set does not exist in the working set, it will be created.  If not unspecified, the table itself will be returned in the working set.")]
		public string ParentDataSetName
		{
			get { return _parentDataSetName; }
			set { _parentDataSetName = value; }
		}
		#endregion

		#region Private methods
		private static void RemoveTableFromParentDataSet(DataTable dt)
		{
			DataSet parentDataSet = dt.DataSet;
			if (parentDataSet != null)
			{
				// This theoritically should not happen, But just in case
				if (parentDataSet.Tables.CanRemove(dt))
					parentDataSet.Tables.Remove(dt);
				else
					throw new DataException(StringTable.GetString("CantRemoveTableFromDataSet"));
			}
		}
		#endregion
	}
	#endregion
}
