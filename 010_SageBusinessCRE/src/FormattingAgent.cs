using System;
using System.Data;
using Sage.AOF;
using Sage.Diagnostics;
using Sage.Messaging;
using Sage.Data.AOF;
using System.ComponentModel;

namespace Sage.Business.CRE
{
  [
    Category("Business"),
    DescriptionAttribute("Listens for column changing events in the specified data table and formats/validates the change.")
  ]
  public class FormattingAgent : Agent
  {
    // members
    private FormattingService _formattingService = null;
    /// <summary>
    /// An empty data set name makes OnActivate read the table straight from the working set under
    /// the data table name.
    /// </summary>
    private string _dataSetWorkingSetName = "";
    /// <summary>
    /// Used as the working set key when no data set name is set, and otherwise as the table name
    /// inside that data set.
    /// </summary>
    private string _dataTableWorkingSetName = "DataTable";
    private string _sourceTableName = "";
    private bool _dataAreFormatted = false;
    private DataColumnChangeEventArgs _formattingInformation = null;

		public enum MetaDataSource
		{
			System					= 0,
			Accounting				= 1,
			EstimatingEstimate		= 2,
			EstimatingDatabase		= 3
		};


    // construction
    public FormattingAgent()
    {
    }

    //
    // overrides
    //
    protected override void OnActivate()
    {
      // Created on each activation, so the agent never shares formatting rules with another
      // instance.
      _formattingService = new FormattingService();
      // get data set from work space
      DataTable t = null;
      if((_dataSetWorkingSetName == null) || _dataSetWorkingSetName.Length == 0)
        t = (DataTable)workingSet.GetValue(_dataTableWorkingSetName);
      else
      {
        // No check is made for a missing data set or table here, so either being absent throws
        // when the handlers are hooked.
        DataSet ds = (DataSet)workingSet.GetValue(_dataSetWorkingSetName);
        t = ds.Tables[_dataTableWorkingSetName];
      }
      // hook the validate method
      t.ColumnChanging += new DataColumnChangeEventHandler(table_ColumnChanging);
      // ColumnChanged writes the formatted value back, because a value set in ColumnChanging alone
      // may not carry the formatted text through to the row.
      t.ColumnChanged += new DataColumnChangeEventHandler(table_ColumnChanged);
    }

    //
    // properties
    //
    [DescriptionAttribute("The working set name of the data set (for data table retrieval)")]
    public string DataSetWorkingSetName
    {
      get { return _dataSetWorkingSetName; }
      set { _dataSetWorkingSetName = value; }
    }

    [DescriptionAttribute("The working set name of the data table")]
    public string DataTableWorkingSetName
    {
      get { return _dataTableWorkingSetName; }
      set { _dataTableWorkingSetName = value; }
    }

    [DescriptionAttribute("e source table name")]
    public string SourceTableName
    {
      get { return _sourceTableName; }
      set { _sourceTableName = value;	}
    }

    //
    // event handlers
	//
    // the delegate that handles the DataTable.ColumnChanging event
    private void table_ColumnChanging(object sender, DataColumnChangeEventArgs e)
    {
	  // knock out in-process formatting
	  if(e.ProposedValue == null)
	  {
		  // A null proposed value clears any pending formatted value, so a later ColumnChanged
		  // does not write stale text.
		  _dataAreFormatted = false;
		  _formattingInformation = null;
		  return;
	  }
    
      // trigger formatting only for the specific columns
      // of specific table that require formatting
      if(!_formattingService.NeedsFormatting(SourceTableName, e.Column.ColumnName))
        return;

	  // check for undo in progress -- short circuit if yes
	  if(IsPerformingUndo(e.Row.Table))
	  {
		  // During an undo the restored value must go in unchanged, so any pending formatted value
		  // is dropped as well.
		  _dataAreFormatted = false;
		  _formattingInformation = null;
		  return;
	  }

	  // short circuit when we just did the formatting
	  // to avoid recursion
	  if(_dataAreFormatted && _formattingInformation != null && _formattingInformation.Row == e.Row && 
		 _formattingInformation.Column == e.Column && _formattingInformation.Row[_formattingInformation.Column].ToString() == e.ProposedValue.ToString())
	  {
		  // The write-back in ColumnChanged raises ColumnChanging again for the same row and
		  // column; matching the stored value against the proposed one ends that second pass
		  // instead of formatting again.
		  _dataAreFormatted = false;
		  _formattingInformation = null;
		  return;
	  }

      try
      {
		// KO in-process
		_dataAreFormatted = false;
		// State is cleared before formatting so that a failing FormatText leaves nothing pending
		// for ColumnChanged.
		_formattingInformation = null;

        // PRECONDITION: e.Column.DataType == typeof(string)
        if(e.Column.DataType == typeof(String))
        {
          // format text as necessary
          string newVal = _formattingService.FormatText(SourceTableName, e.Column.ColumnName, e.ProposedValue.ToString());
          // save the formatted value into the proposed value
          e.ProposedValue = newVal;
          // save formatting information
          _formattingInformation = new DataColumnChangeEventArgs(e.Row, e.Column, newVal);
		  // Set again explicitly, so ColumnChanged reads the formatted text from this object
		  // however the constructor stores it.
		  _formattingInformation.ProposedValue = newVal;
		  // signal ready to go
		  _dataAreFormatted = true;
        }//e.Column.DataType == string
      }
      catch(Exception ex)
      {
        // pass along an exception that describes the failing row and column
        RowColumnException stVal = new RowColumnException(e.Row, e.Column.ColumnName, ex.Message, DataRowAction.Change);
        // The failure is posted to "Validator" listeners before it is thrown, so it is reported
        // even if the caller catches the exception.
        workingSet.MessageBoard().SendMessage(new MessageTypeDescriptor("Validator").Xml, stVal); 
        throw stVal;
      }
    }//table_ColumnChanging

	
  /// <summary>
  /// True only when some success response carries an "IsPerformingUndo" parameter that converts to
  /// true; no responses, or unconvertible values, count as no undo.
  /// </summary>
  private bool IsPerformingUndo(System.Data.DataTable t)
  {
	  bool isPerformingUndo = false;
			
	  string responseXml = workingSet.MessageBoard().SendMessage(new MessageTypeDescriptor("IsPerformingUndo").Xml, t);
	  MessageResponseCollection undoResponse = new MessageResponseCollection(responseXml);
	  if(undoResponse.SuccessCount > 0 && undoResponse.Successes != null)
	  {
		  foreach(SuccessResponse controllerResponse in undoResponse.Successes) 
		  {
			  IReturnParam undoReturnParam = controllerResponse.ReturnParams.Find("IsPerformingUndo");
			  if(undoReturnParam != null) 
			  {
				  try
				  {
					  // report the value if it's true. Otherwise, just loop on
					  bool undoFlag = Convert.ToBoolean(undoReturnParam.Value);
					  if(undoFlag) 
					  {
						  isPerformingUndo = true;
						  // A single true answer is enough, so the remaining responses are not
						  // read.
						  break;//out of foreach statement
					  }
				  }
				  catch 
				  {
					  // ignore it, just play value-free
				  }
			  }
		  }
	  }
			
	  return (isPerformingUndo);
  }// IsPerformingUndo

    // the delegate that handles the DataTable.ColumnChanged event
    private void table_ColumnChanged(object sender, DataColumnChangeEventArgs e)
    {
	  // Only the row and column formatted in ColumnChanging are written back; a change to any
	  // other cell passes through.
	  if(_formattingInformation != null && _dataAreFormatted && e.Row == _formattingInformation.Row && e.Column == _formattingInformation.Column)
	  {
		  // notify our message board about the changed
		  // data so that it can be recorded for reporting
		  // in controller save commit messages
		  workingSet.MessageBoard().SendMessage(new MessageTypeDescriptor("Formatted").Xml, _formattingInformation);
	  
		  // save the formatted value to the table
		  e.Row[e.Column] = _formattingInformation.ProposedValue;
	  }
    }
  }
}
