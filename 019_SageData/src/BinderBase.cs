using System.ComponentModel;
using Sage.Data.CRE;

namespace Sage.Data
{
	/// <summary>
	/// Summary description for BinderBase.
	/// </summary>
	public class BinderBase : System.ComponentModel.Component
	{
		/// <summary>
		/// Every setting starts as an empty string rather than null, so callers can read Length
		/// without a null check.
		/// </summary>
		private string _DBMS = "";
		private string _databaseLocation = "";
		private string _userId = "";
		private string _password = "";
		private string _server = "";
		private string _connectionType = "";
		private string _tableNames = "";
		private string _columnNames = "";
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		/// <summary>
		/// The container takes ownership of this component and disposes it together with the
		/// container.
		/// </summary>
		public BinderBase(System.ComponentModel.IContainer container)
		{
			///
			/// Required for Windows.Forms Class Composition Designer support
			///
			container.Add(this);
			// Runs after the component is added to the container, so the components field is
			// created last.
			InitializeComponent();
		}

		public BinderBase()
		{
			///
			/// Required for Windows.Forms Class Composition Designer support
			///
			InitializeComponent();
		}
		
		/// <summary>
		/// Hidden from the property grid; these values are set in code, not edited in the designer.
		/// </summary>
		[Browsable(false)]
		public string Server
		{
			get
			{
				return _server;
			}
			set
			{
				_server = value;
			}
		}
		
		[Browsable(false)]
		public string DBMS
		{
			get
			{
				return _DBMS;
			}
			set
			{
				_DBMS = value;
			}
		}
		
		[Browsable(false)]
		public string UserId
		{
			get
			{
				return _userId;
			}
			set
			{
				_userId = value;
			}
		}

		[Browsable(false)]
		public string DatabaseLocation
		{
			get
			{
				return _databaseLocation;
			}
			set
			{
				_databaseLocation = value;
			}
		}
		
		[Browsable(false)]
		public string ConnectionType
		{
			get
			{
				return _connectionType;
			}
			set
			{
				_connectionType = value;
			}
		}
		
		/// <summary>
		/// Held as plain text and returned unchanged by the getter.
		/// </summary>
		[Browsable(false)]
		public string Password
		{
			get
			{
				return _password;
			}
			set
			{
				_password = value;
			}
		}
		[Browsable(false)]
		public string TableNames
		{
			get
			{
				return _tableNames;
			}
			set
			{
				_tableNames = value;
			}
		}
		[Browsable(false)]
		public string ColumnNames
		{
			get
			{
				return _columnNames;
			}
			set
			{
				_columnNames = value;
			}
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Only managed children are released on an explicit Dispose; a finalizer call skips
			// them.
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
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
	}
}
