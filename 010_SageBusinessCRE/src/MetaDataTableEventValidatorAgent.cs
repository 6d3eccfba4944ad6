using System;
using System.Data;
using Sage.AOF;
using Sage.Diagnostics;
using System.ComponentModel;
using System.Collections.Specialized;
using System.Collections;
using System.Xml;
using Sage.Messaging;

namespace Sage.Business.CRE
{
	/// <summary>
	/// Checks column values on every change, and required fields on row add or change, against
	/// dictionary metadata, unless an undo runs or the controller disables it.
	/// </summary>
	[
		DescriptionAttribute("Attaches to data table events (column and row changes) to enforce validation based on dictionary information")
	]
	public class MetaDataTableEventValidatorAgent : Agent
	{
		// members
		private string _dataSetName = "";
		private string _dataTableName = "";
		private string _validationControllerName = "DataTableValidationController";
		/// <summary>
		/// A default controller is used when the working set supplies none, so the handlers never
		/// see a null controller.
		/// </summary>
		private DataTableValidationController _validationController = new DataTableValidationController();

		private MetaDataTableValidator _validator = new MetaDataTableValidator();

		// construction
		public MetaDataTableEventValidatorAgent()
		{
		}

		public MetaDataTableEventValidatorAgent(string sourceTableName, string dataSetName, string dataTableName)
		{
			// Goes through the property, so the name is stored on the validator rather than in a
			// field of this agent.
			SourceTableName = sourceTableName;
			_dataSetName = dataSetName;
			_dataTableName = dataTableName;
		}

		//
		// overrides
		//
		protected override void OnActivate()
		{
			// parameter checking
			ArgumentValidator.ValidateNonEmptyString(this.DataTableName, "DataTableName", this.GetType().Name);
			// Both names are checked before the table is fetched, so a missing name fails here
			// instead of as a null table.
			ArgumentValidator.ValidateNonEmptyString(this.SourceTableName, "SourceTableName", this.GetType().Name);

			// get datatable to validate
			DataTable dt = GetDataTable();
			// hook the validate method
			dt.ColumnChanging += new DataColumnChangeEventHandler(table_ColumnChanging);
			// Row events catch required fields, which a single column change cannot show.
			dt.RowChanging += new DataRowChangeEventHandler(table_RowChanging);

			// find the validation controller that cancels validation for special conditions
			if(this.ValidationControllerName.Length > 0 && workingSet.Contains(ValidationControllerName) && workingSet.GetValue(ValidationControllerName) != null)
			{
				// Replaces the default only when the working set holds a non-null entry under the
				// name.
				_validationController = (DataTableValidationController) workingSet.GetValue(ValidationControllerName);
			}
		}



		// the delegate that handles the DataTable.ColumnChanging event
		private void table_ColumnChanging(object sender, DataColumnChangeEventArgs e)
		{
			// allow for optional validation
			//  there are inconveniences with relying on the dataset to validate data, one is when we need to append (or not)
			//	a fax or email suffix. We can't do that with facsimile database as it's a facsimile number and cannot have
			//	the emailsuffix in it (on save). So on retreive we remove it. But the dataset (on change event) will say it's
			//	invalid data because it cannot contain characters. So we can, in our code, optionally disable the event and then
			//	call the method to do our own validation.
			if(this._validationController.EnableColumnChangingValidation && MetaDataTableEventValidatorAgent.OkToValidate(e.Row.Table))
			{
				// validate
				_validator.ValidateColumnCanChange(e.Row, e.Column, e.ProposedValue);
				// Both checks run before the value is committed; an exception from either rejects
				// the change.
				_validator.ValidateColumn(e.Row, e.Column, e.ProposedValue);
			}
		}

		// the delegate that handles the DataTable.RowChanging event
		private void table_RowChanging(object sender, DataRowChangeEventArgs e)
		{
			// allow for optional validation
			if(this._validationController.EnableRowChangingValidation)
			{
				// Note: on column changing, there are no required field problems, but there
				//  are on add and change
				if(e.Action == DataRowAction.Add || e.Action == DataRowAction.Change)
				{
					// The undo query runs only after the cheaper action test, so deletes and
					// commits send no message.
					if(MetaDataTableEventValidatorAgent.OkToValidate(e.Row.Table))
					{
						_validator.CheckRequiredFields(e.Row, e.Action);
					}
				}//Add or Change
			}
		}

		//
		// helper methods
		//

		// get the DataTable validate
		private DataTable GetDataTable()
		{
			DataTable t = null;
			// get data set from work space
			if(DataSetName.Length > 0)
			{
				DataSet ds = (DataSet)workingSet.GetValue(DataSetName);
				// A missing data set throws here; a missing table yields null, which fails when
				// the handlers are hooked.
				t = ds.Tables[DataTableName];
			}//DataSetName specified
			else
				t = (DataTable)workingSet.GetValue(DataTableName);

			return t;
		}

		// Check to see if CRE tables is performing an undo. Do not do anything if
		// doing an undo
		private static bool OkToValidate(DataTable dt)
		{
			// A fresh WorkingSet is used, since this static method cannot reach the agent's own
			// working set.
			WorkingSet ws = new WorkingSet();
			MessageTypeDescriptor mdDescriptor = new MessageTypeDescriptor("IsPerformingUndo");
			string responseXml = 
				ws.MessageBoard().SendMessage(mdDescriptor.Xml, dt);
			MessageResponseCollection undoResponse = 
				new MessageResponseCollection(responseXml);
			bool ok = true;
			if(undoResponse.SuccessCount > 0) 
			{
				foreach(ISuccessResponse controllerResponse in undoResponse.Successes) 
				{
					IReturnParam undoReturnParam = controllerResponse.ReturnParams.Find("IsPerformingUndo");
					if(undoReturnParam != null) 
					{
						// XmlConvert accepts only "true", "false", "1" and "0"; any other value
						// throws out of validation.
						ok = ! XmlConvert.ToBoolean(undoReturnParam.Value);
					}
					// Any one responder reporting an undo stops validation; later responses are
					// not read.
					if(ok == false)
						break;
				}
			}


			return(ok);
		}

		//
		// properties
		//
		// name of a dataset in the working set to find the dataTable in
		[
		DescriptionAttribute("Optional: The name of a data set to be found in the working set")
		]
		public string DataSetName
		{
			get { return _dataSetName; }
			set { _dataSetName = value; }
		}

		// name of the data table to be validated
		[
		DescriptionAttribute("The name of a data table to be found in the working set or data set")
		]
		public string DataTableName
		{
			get { return _dataTableName; }
			set { _dataTableName = value; }
		}

		/// <summary>
		/// Name of the source table, as in the metadictionary tablename
		/// </summary>
		[
		DescriptionAttribute("The name of the database table whose metadata will be used invalidating the DataTable")
		]
		public string SourceTableName
		{
			// Stored on the validator, which uses it to look up dictionary metadata for this
			// table.
			get { return _validator.SourceTableName; }
			set { _validator.SourceTableName = value; }
		}


		// name of the data table validation controller to be found in the working set
		[
		DescriptionAttribute("Optional: The name of a DataTableValidationController that is to be found int the working set")
		]
		public string ValidationControllerName
		{
			get { return _validationControllerName; }
			set { _validationControllerName = value; }
		}

		/// <summary>
		/// Clients can require that fields beyond what's required by the dictionary be required (w/ key set)
		/// e.g. customerkey in opportunitystage, etc
		/// </summary>
		[
		DescriptionAttribute("Require additional fields beyond what the dictionary says is required"),
			Browsable(false)
		]
		public StringCollection AdditionalRequiredFields
		{
			get { return _validator.AdditionalRequiredFields; }
		}

		/// <summary>
		/// Clients can override dictionary settings for signed/unsigned nature of numeric fields
		/// e.g. set account.annualsales to be signed even though the dictionary defines it as unsigned
		/// </summary>
		[
		DescriptionAttribute("Clients can override dictionary settings for signed/unsigned nature of numeric fields"),
			Browsable(false)
		]
		public Hashtable SignedNumericOverrides
		{
			get { return _validator.SignedNumericOverrides; }
		}

		/// <summary>
		/// Clients can override the minimum value for a numeric field
		/// </summary>
		[
		DescriptionAttribute("override the minimum value for a numeric field"),
		Browsable(false)
		]
		public Hashtable MinimumValueOverrides
		{
			get { return _validator.MinimumValueOverrides; }
		}

		/// <summary>
		/// cliens can also override the max value for a numeric field
		/// </summary>
		[
		DescriptionAttribute("override the maximum value for a numeric field"),
		Browsable(false)
		]
		public Hashtable MaximumValueOverrides
		{
			get { return _validator.MaximumValueOverrides; }
		}

	}//MetaDataTableEventValidatorAgent
}
