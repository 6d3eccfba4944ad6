/*
 * Supplies a drop-down grid with rows fetched from an entity service, plus column widths, display
 * formatting and sort comparers read from table metadata. Rows come from running Command with
 * InputParams and taking the table named ReturnTableName from the result. They are fetched on the
 * first read of GridDataSource and kept until Requery fetches again and raises
 * DataSourceRequeried. SourceTableName selects the metadata table, and ValueMember names the key
 * column that Format and FindExact use. The metadata loader and the formatter are created on first
 * use and reused by every later call.
 */
using System;
using System.Diagnostics;
using System.Data;
using System.Collections;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Windows.Forms;

using Sage.Data.CRE;
using Sage.Business.CRE;
using Sage.Business.AOF;
using Sage.Windows.Forms.CommonLayoutControls;

namespace Sage.Windows.Forms.CRE.Shared
{
    /// <summary>
    /// ToolboxItem(false) keeps the component off the designer toolbox.
    /// </summary>
    [ ToolboxItem(false) ]
    public class ComboDropGridDataProvider : System.ComponentModel.Component, Sage.Windows.Forms.Shared.IComboDropGridDataProvider
    {
        #region Members
        /// <summary>
        /// Holds the result of the last fetch. Null means nothing has been fetched yet, or the
        /// service returned no table under ReturnTableName.
        /// </summary>
        private DataTable _table;
        /// <summary>
        /// Backs both SourceTableName and MetaDataTableName.
        /// </summary>
        private string _sourceTableName = "";
        private string _Command = "";
        private string _returnTableName = "";
        /// <summary>
        /// Backs both ValueMember and DefaultValueMember, so setting one changes what the other
        /// returns.
        /// </summary>
        private string _defaultValueMember = "";
        private StringCollection _columnHeadings;
        private StringCollection _hiddenColumns;
        /// <summary>
        /// Passed as-is to the entity service on each fetch. Entries must be in place before the
        /// first read of GridDataSource or before Requery; later changes do not affect the cached
        /// table.
        /// </summary>
        private Hashtable _inputParams = new Hashtable();
        private MetaDataLoader _metaDataLoader;
        private FormattingService _formatter;
        private System.ComponentModel.Container components;
        #endregion

        #region Constructors
        /// <summary>
        /// Adding itself to the container lets the container dispose this component along with its
        /// others.
        /// </summary>
        public ComboDropGridDataProvider(System.ComponentModel.IContainer container)
        {
            //
            // Required for Windows.Forms Class Composition Designer support
            //
            container.Add(this);
            _columnHeadings = new StringCollection();
            _hiddenColumns = new StringCollection();

            InitializeComponent();
        }
        public ComboDropGridDataProvider()
        {
            _columnHeadings = new StringCollection();
            _hiddenColumns = new StringCollection();

            InitializeComponent();
        }
        #endregion

        #region Public Methods
        /// <summary>
        /// Browsable(false) hides this from the property grid; reading it there would also trigger
        /// a service fetch.
        /// </summary>
        [ Browsable(false) ]
        public DataTable GridDataSource 
        {
            get
            {
                // While the fetched table stays null, each read calls the service again.
                if (_table == null)
                {
                    GetData();
                }
                return _table;
            }
        }

        /// <summary>
        /// The string collection editor lets headings be typed at design time. Content
        /// serialization writes the items into designer code rather than replacing the collection.
        /// </summary>
        [ Editor("System.Windows.Forms.Design.StringCollectionEditor, System.Design", 
                 "System.Drawing.Design.UITypeEditor, System.Drawing"),
          Category("Grid Data"),
          Description("Column headings to match up to the columns of the data source.  Alternatively, specify a source table name to retrieve the column headings from metadata."),
          DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public StringCollection ColumnHeadings 
        {
            get { return _columnHeadings; }
        }

        [ Editor("System.Windows.Forms.Design.StringCollectionEditor, System.Design", 
                 "System.Drawing.Design.UITypeEditor, System.Drawing"),
          Category("Grid Data"),
          Description("Specify any columns in the data source that should be suppressed from the drop grid"),
          DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public StringCollection HiddenColumns 
        {
            get { return _hiddenColumns; }
        }

        [ Browsable(false) ]
        public string MetaDataTableName
        {
            get { return _sourceTableName; }
        }

        [ Browsable(false) ]
        public string DefaultValueMember 
        {
            get {  return _defaultValueMember; }
        }

        public void Validate(System.Object sender, System.ComponentModel.CancelEventArgs e)
        {
        }
        #endregion

        #region Public Events
        public event EventHandler DataSourceRequeried;
        #endregion

        #region Public Methods
        public int GetDefaultColumnWidth(string strColumn)
        {
            // get the width from MetaData
            int iWidth = 0;

            // Looks the column up in the metadata of SourceTableName. A column missing from the
            // metadata yields 0.
            IDataField field = MetaDataTable[strColumn];
            if (field != null)
            {
                iWidth = field.DefaultWidth;
            }

            return iWidth;
        }

        public int GetMaxColumnWidth(string strColumn)
        {
            // get the width from MetaData
            int iWidth = 0;

            IDataField field = MetaDataTable[strColumn];
            if (field != null)
            {
                // Uses the larger of the two sizes; for example, ColumnSize 10 and FieldLength 25
                // gives 25.
                iWidth = System.Math.Max(field.ColumnSize, field.FieldLength);
            }

            return iWidth;
        }

        /// <param name="text">Ex: 1100000-999999999-0000000001</param>
        /// <returns>Formatted text</returns>
        public string Format(string text)
        {
            string result = text;
            // Both names are required. The text is unformatted and then formatted again for the
            // ValueMember column of SourceTableName. If either name is empty, the input comes back
            // untouched.
            if (DefaultValueMember != null && DefaultValueMember.Length > 0 &&
                SourceTableName != null && SourceTableName.Length > 0)
            {
                result = Formatter.FormatText(SourceTableName, DefaultValueMember, Formatter.UnformatText(SourceTableName, DefaultValueMember, text));
            }
            return result;
        }
        
        public bool FindExact(string text)
        {
            bool found = false;

            // DefaultValueMember should not be null/empty but just in case
            if (DefaultValueMember != null && DefaultValueMember.Length > 0 && GridDataSource != null &&
                text != null && text.Length > 0)
            {
                // Matching trims both sides and ignores case, so " abc " matches a row holding
                // "ABC". The first match ends the scan.
                string compareText = text.Trim();
                foreach (DataRow row in (GridDataSource.Rows))
                {
                    if (string.Compare(row[DefaultValueMember].ToString().Trim(), compareText, true) == 0)
                    {
                        found = true;
                        break;
                    }
                }
                if (!found)
                {
                    // Only misses are traced, together with the row count of the searched table.
                    Trace.WriteLine(string.Format("ComboDropGridDataProvider did not find any match for '{0}' in FindExact", text));
                    Trace.WriteLine(string.Format("\tGridDataSource row count={0}", GridDataSource.Rows.Count));
                }
            }
            return found;
        }

        public IComparer GetComparer(string strColumnName)
        {
            IComparer result = null;

            if (MetaDataTable != null)
            {
                IDataField field = MetaDataTable[strColumnName];
                // A comparer is built only for formatted fields with a nonzero correspondence
                // code. Its section length comes from that code and the field's section number;
                // every other case returns null.
                if (field != null && field.Formatted && field.CorrespondenceCode != 0)
                {
                    result = new SectionedComparer(Formatter.GetSectionLength(field.CorrespondenceCode,
                        field.SectionNumber));
                }
            }
            return result;
        }
        #endregion

        #region Public properties
        [ Category("Grid Data"), 
          Description("command to issue to the entity service to retrieve data") ]
        public string Command
        {
            get { return _Command; }
            set { _Command = value; }
        }

        [ Category("Grid Data"), 
          Description("The name of the DataTable returned by the entity service") ]
        public string ReturnTableName
        {
            get { return _returnTableName; }
            set { _returnTableName = value; }
        }

        [ Category("Grid Data"), 
          Description("The name of the source database table used for column description lookups.  Use this or the ColumnHeadings property, but not both.") ]
        public string SourceTableName
        {
            get { return _sourceTableName; }
            set { _sourceTableName = value; }
        }

        [ Category("Grid Data"), 
          Description("The default ValueMember for this data provider") ]
        public string ValueMember
        {
            get {  return _defaultValueMember; }
            set {  _defaultValueMember = value; }
        }

        public Hashtable InputParams { get { return _inputParams; } }
        #endregion

        #region Support Routines
        private void GetData()
        {
            Hashtable args;

            EntityService svc = new EntityService(CurrentConnectionInfo.GetAccountingInfo());
            // The connection comes from CurrentConnectionInfo.GetAccountingInfo() on every fetch,
            // and only ReturnTableName is requested as output.
            args = svc.ExecuteAndReturn(Command, InputParams, new string[] { ReturnTableName });

            // A missing key gives null from the Hashtable indexer, which leaves _table null.
            _table = (DataTable)args[ReturnTableName];
        }

        private IMetaDataTable MetaDataTable
        {
            get
            {
                if( _metaDataLoader == null )
                {
                    _metaDataLoader = new MetaDataLoader();
                }
                // The loader is cached, but GetMetaData runs on each property read, always against
                // the transactional connection.
                return _metaDataLoader.GetMetaData( SourceTableName, MetaDataLoader.ConnectionType.CONNECTION_TRANSACTIONAL );
            }
        }

        /// <summary>
        /// One FormattingService serves both Format and GetComparer for the provider's lifetime.
        /// </summary>
        private FormattingService Formatter
        {
            get
            {
                if( _formatter == null )
                {
                    _formatter = new FormattingService();
                }
                return _formatter;
            }
        }
        #endregion

        #region Component Designer generated code
        
        /// <summary>
        /// Replaces the cached table unconditionally, then raises DataSourceRequeried so
        /// subscribers can read the new table through GridDataSource.
        /// </summary>
        public void Requery()
        {
            GetData();

            if (DataSourceRequeried != null)
            {
                DataSourceRequeried(this, EventArgs.Empty);
            }
        }

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            try
            {
                if( disposing && ( components != null ) )
                {
                    components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        #region Component Designer generated code
        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
        }
        #endregion
#endregion
    }
}
