using System;
using System.Collections;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Data;

using Interop.tsObjectFactory;
using Interop.tsAuthInterfaces;

namespace Sage.Windows.Forms.CRE.Shared
{
    /// <summary>
    /// This class provides data for combo tran drop grids that handle operator and group security IDs.
    /// </summary>
    public class SecurityIDsComboDataProvider : Sage.Windows.Forms.Shared.IComboDropGridDataProvider
    {
        /// <summary>
        /// This value is set as the factory's DeveloperID before any object is created.
        /// </summary>
        private const string SOLVINOR_DEV_ID = "YOUR-DEVELOPER-ID";
        private const string SECURITY_MGR_PROG_ID = "tsGoldSecurityManager.SecurityManager";

        private const string TYPE_GROUP    = "Group";
        private const string TYPE_OPERATOR = "Operator";
      
        private const string COLUMN_ID          = "ID";
        private const string COLUMN_TYPE        = "Type";
        private const string COLUMN_DESCRIPTION = "Description";


        /// <summary>
        /// Null means the list has not been built yet. Requery resets it to null to force a
        /// rebuild.
        /// </summary>
        private DataTable _securityIDList         = null;
        private ISecurityManager _securityManager = null;
      
        public SecurityIDsComboDataProvider()
        {}

        public void Validate(System.Object sender, System.ComponentModel.CancelEventArgs e)
        {
        }

        public event EventHandler DataSourceRequeried;

        public DataTable GridDataSource 
        {
            get
            {
                if (null == _securityIDList)
                {
                    BuildSecurityIDList();
                }
                return _securityIDList;
            }
        }


        public string MetaDataTableName
        {
            get
            {
                return "";
            }
        }

        public string DefaultValueMember 
        {
            get
            {
                return COLUMN_ID;
            }
        }

        public StringCollection ColumnHeadings 
        {
            // Null headings and hidden columns mean the grid uses the table's own three columns as
            // they are.
            get { return null; }
        }

        public StringCollection HiddenColumns 
        {
            get { return null; }
        }

        public int GetDefaultColumnWidth(string strColumn)
        {
            return 0;
        }

        public int GetMaxColumnWidth(string strColumn)
        {
            return 0;
        }
      
        public bool FindExact(string text)
        {
            // Always reports no match, whatever the grid contains.
            return false;        
        }

        public string Format(string text)
        {
            return text;
        }

        public void Requery()
        {
            _securityIDList = null;
            BuildSecurityIDList();
            
            if (DataSourceRequeried != null)
            {
                DataSourceRequeried(this, EventArgs.Empty);
            }
        }

        public IComparer GetComparer(string strColumnName)
        {
            return null;
        }

        private void BuildSecurityIDList()
        {
            if (null == _securityIDList)
            {
                //*** First create the underlying datatable of collection of
                //*** System.Data.DataRow objects
                _securityIDList = new DataTable("SecurityIDs");

                // Columns are untyped strings. The row arrays added later must follow this ID,
                // Type, Description order.
                _securityIDList.Columns.Add(COLUMN_ID);
                _securityIDList.Columns.Add(COLUMN_TYPE);
                _securityIDList.Columns.Add(COLUMN_DESCRIPTION);

                // build it up manually
                AddGroups  ( _securityIDList );
                // Groups are added before operators. A name that is both a group and an operator
                // appears twice, once with each type.
                AddOperators( _securityIDList );
            }
        }


        private void AddGroups(DataTable securityIDList)
        {
            // Add the groups in the system to the list

            // the items are a collction of Pair objects in the form:
            //
            // ID			- String  key(ie what get attached the operator to the group (group name))
            // FullName		- String  value (ie what the user sees (full name of the group))
            //
            Interop.tsComUtils.IPairCollection groupCollection = (Interop.tsComUtils.IPairCollection) SecurityManager.GetGroups();
        
            if ( groupCollection != null )
            {
                foreach ( Interop.tsComUtils.IPair pair in groupCollection )
                {
                    // pair.Name goes into the ID column and pair.Value into Description. A null
                    // collection adds no rows.
                    securityIDList.Rows.Add
                        ( 
                        new object [] 
                        {
                            pair.Name, 
                            TYPE_GROUP, 
                            pair.Value
                        }
                        ); 
                }
            }
        }


        private void AddOperators(DataTable securityIDList)
        {
            // Add the operators in the system to the list

            // the items are a collction of Pair objects in the form:
            //
            // ID			- String  key (ie the text used to login)
            // FullName		- string  value (ie what the user sees (the operator's full name))
            //
            Interop.tsComUtils.IPairCollection userCollection = (Interop.tsComUtils.IPairCollection) SecurityManager.GetUsers();
        
            if ( userCollection != null )
            {
                foreach ( Interop.tsComUtils.IPair pair in userCollection )
                {
                    securityIDList.Rows.Add
                        ( 
                        new object [] 
                        {
                            pair.Name, 
                            TYPE_OPERATOR, 
                            pair.Value
                        }
                        ); 
                }
            }
        }
    
        private ISecurityManager SecurityManager
        {
            get
            {
                // The COM factory and security manager are created on first use and then reused
                // for this provider's lifetime.
                if ( _securityManager == null)
                {
                    // create the tsFactory to retrieve the solvinor objects
                    //
                    FactoryClass factory = new FactoryClass();
                    
                    // if you don't set the devid some method used to get the standard folders fail 
                    //
                    factory.DeveloperID = SOLVINOR_DEV_ID;

                    // offload creation of the correct factory to TSFactory class
                    //
                    _securityManager = (ISecurityManager) factory.CreateObject(SECURITY_MGR_PROG_ID);

                }
                return _securityManager;
            }
        }
    }
}
