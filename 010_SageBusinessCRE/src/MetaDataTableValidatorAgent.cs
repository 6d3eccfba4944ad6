/*
 * On activation, runs the metadata validator over every added or modified row of a table taken
 * from the working set. SourceTableName and the override collections pass straight through to the
 * one MetaDataTableValidator the agent owns, so settings made on the agent are the ones used
 * during validation. The table is looked up inside a named data set when DataSetName is non-empty,
 * and otherwise directly by DataTableName.
 */
using System.Data;

using Sage.AOF;
using Sage.Data.AOF;
using Sage.Data.CRE;
using Sage.Diagnostics;
using System.ComponentModel;

namespace Sage.Business.CRE
{
    /// <summary>
    /// Validates the changed fields of a data table against the metadata of its source database table.
    /// </summary>
    [Description("Validates all fields in the specified table against metadata for the database table on agent activation")]
    public class MetaDataTableValidatorAgent : Agent
    {
        #region properties
        [Description("Optional: The name of a data set to be found in the working set")]
        public string DataSetName
        {
            get { return _dataSetName; }
            set { _dataSetName = value; }
        }

        [Description("The name of a data table to be found in the working set or data set")]
        public string DataTableName
        {
            get { return _dataTableName; }
            set { _dataTableName = value; }
        }

        [Description("The name of the database table whose metadata will be used invalidating the DataTable")]
        public string SourceTableName
        {
            get { return _validator.SourceTableName; }
            // Setting a different name also clears the validator's cache of failed field names.
            set { _validator.SourceTableName = value; }
        }

        [Description("Require additional fields beyond what the dictionary says is required"), Browsable(false)]
        public System.Collections.Specialized.StringCollection AdditionalRequiredFields
        {
            get { return _validator.AdditionalRequiredFields; }
        }

        [Description("Clients can override dictionary settings for signed/unsigned nature of numeric fields"), Browsable(false)]
        public System.Collections.Hashtable SignedNumericOverrides
        {
            get { return _validator.SignedNumericOverrides; }
        }

        [Description("override the minimum value for a numeric field"), Browsable(false)]
        public System.Collections.Hashtable MinimumValueOverrides
        {
            get { return _validator.MinimumValueOverrides; }
        }

        [Description("override the maximum value for a numeric field"), Browsable(false)]
        public System.Collections.Hashtable MaximumValueOverrides
        {
            get { return _validator.MaximumValueOverrides; }
        }
        #endregion properties

        #region constructors
        public MetaDataTableValidatorAgent()
        {}

        public MetaDataTableValidatorAgent(string sourceTableName, string dataSetName, string dataTableName)
        {
            // Goes through the property so that the validator receives the name.
            SourceTableName		= sourceTableName;
            _dataSetName		= dataSetName;
            _dataTableName		= dataTableName;
        }
        #endregion constructors
            
        protected override void OnActivate()
        {
            // Both names must be non-empty before any lookup; DataSetName may stay empty.
            ArgumentValidator.ValidateNonEmptyString(DataTableName, "DataTableName", this.GetType().Name);
            ArgumentValidator.ValidateNonEmptyString(SourceTableName, "SourceTableName", this.GetType().Name);

            DataTable dt = GetDataTable();

            // Unchanged and deleted rows are skipped. The first invalid field throws out of the
            // loop, so later rows are not checked.
            foreach(DataRow r in dt.Rows)
            {
                if(DataRowState.Added == r.RowState ||  DataRowState.Modified == r.RowState)
                {
                    _validator.ValidateAllDirtyFields(r);
                }
            }
        } // end method OnActivate

        private DataTable GetDataTable()
        {
            DataTable dt = null;

            // An empty DataSetName, the default, selects the direct working-set lookup.
            if(_dataSetName.Length > 0)
            {
                DataSet ds = (DataSet)workingSet.GetValue(_dataSetName);
                dt = ds.Tables[_dataTableName];
            }
            else
            {
                dt = (DataTable)workingSet.GetValue(_dataTableName);
            }
            
            return dt;
        }

        #region private/protected members
        private string _dataSetName = "";
        private string _dataTableName = "";

        /// <summary>
        /// Kept for the agent's lifetime, so its cache and overrides persist across activations.
        /// </summary>
        private MetaDataTableValidator _validator = new MetaDataTableValidator();
        #endregion
    }
}
