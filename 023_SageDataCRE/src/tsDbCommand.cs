/*
 * Runs a command as a call to a method found by reflection. Prepare either wraps Text or
 * TableDirect text in a CREATE PROCEDURE statement and has SystemStoredProcedures generate a class
 * with a method named "sp", or, for StoredProcedure, parses the command text into assembly, class
 * and method. Execute resolves the container object and method, builds the arguments from
 * Parameters, invokes the method and reads the affected-row count back from the last argument.
 * ExecuteReader, ExecuteScalar and ExecuteNonQuery all go through Execute and differ only in how
 * they present its result.
 */
namespace Sage.Data.CRE
{
	using System;
	using System.IO;
	using System.Data;
	using System.ComponentModel;
	using System.Drawing.Design;
	using System.ComponentModel.Design;
	using System.Collections;
	using System.Reflection;

	[DesignTimeVisibleAttribute(false), ToolboxItemAttribute(false)]
	public class tsDbCommand : Component, IDbCommand
	{
		/// <summary>
		/// Provider file that GetMethod loads from the configured shared folder when a method is
		/// not found on the current container.
		/// </summary>
		private const string SYSTEM_STOREDPROCEDURES = "Sage.Data.CRE.Provider.dll";

		private tsDbConnection _connection = null;

		public tsDbCommand(System.ComponentModel.IContainer container)
		{
			container.Add(this);
			InitializeComponent();
		}

		public tsDbCommand() {
			InitializeComponent();
		}

		/// <summary>
		/// default component container
		/// </summary>
		private System.ComponentModel.Container components = null;
		private void InitializeComponent() {
			components = new System.ComponentModel.Container();
		}


		/// <summary>
		/// internal value for row set size
		/// </summary>
		private int _rowSetSize = -1;

		/// <summary>
		/// public access to rows in record set
		/// </summary>
		public int RowSetSize
		{
			get
			{
				return _rowSetSize;
			}
			set
			{
				_rowSetSize = value;
			}
		}

		/// <summary>
		/// Sets the same field as Connection; Prepare and the Execute methods throw while it is
		/// null.
		/// </summary>
		public void Initialize(tsDbConnection connection)
		{
			_connection = connection;
		}

		/// <summary>
		/// base command executor
		/// </summary>
		/// <param name="recordsAffected">returns the number of records affected</param>
		/// <returns></returns>
		public object Execute (out int recordsAffected)
		{
			object result = null;
			recordsAffected = 0;

			Prepare();

			PrepareContainer();

			recordsAffected = 0;
			MethodInfo info = GetMethod();
			if (info != null)
			{
				ArrayList parameters = PrepareParameters(info);

				try
				{
					object[] arguments = parameters.ToArray();
					result = info.Invoke(_storedProcedureContainer, arguments);
					// Invoke writes out and ref values back into the arguments array, so the last
					// slot, seeded with 0 by PrepareParameters, now holds the count the method
					// reported.
					recordsAffected = (int) arguments[arguments.Length -1];
				}
				catch (ArgumentException ex)
				{
					// Invoke raises ArgumentException when an argument does not fit the declared
					// parameter type; ParamName names that parameter.
					string message = ex.Message;
					if (ex.InnerException != null)
					{
						message = ex.InnerException.Message;
					}
					throw new DataException( string.Format("Error Executing Command: {0}. {1}, offending Parameter: {2}",CommandText, message, ex.ParamName));
				}
				catch (TargetInvocationException invocationException)
				{
					// Rethrows the exception raised inside the invoked method so callers see it
					// directly rather than the reflection wrapper.
					if (invocationException.InnerException != null)
					{
						throw invocationException.InnerException;
					}
					else
					{
						throw new DataException( string.Format("Error Executing Command: {0}. {1}",CommandText, invocationException.Message), invocationException);
					}
				}
				catch (SystemException e)
				{
					throw e;
				}
				catch (Exception e)
				{
					throw new DataException( string.Format("Error Executing Command: {0}. {1}",CommandText, e.Message), e);
				}
			}

			return result;
		}

		private tsDataParameterCollection _dataParameterCollection = new tsDataParameterCollection();

		/// <summary>
		/// Gets the IDataParameterCollection.
		/// </summary>
		/// <value>
		/// The
		/// parameters of the SQL statement.
		/// </value>
		[LocalizableAttribute(true)]
		[EditorAttribute(typeof (System.ComponentModel.Design.CollectionEditor), typeof (System.Drawing.Design.UITypeEditor))]
		[RefreshPropertiesAttribute(RefreshProperties.All)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public tsDataParameterCollection Parameters
		{
			get { return _dataParameterCollection; }
		}

		/// <summary>
		/// Gets or sets the IDbConnection the DataCommand uses.
		/// </summary>
		/// <value>
		/// The IDbConnection the DataCommand uses.
		/// </value>
		public tsDbConnection Connection
		{
			get { return _connection; }
			set { _connection = value; }
		}

		/// <summary>
		/// Creates a new IDbDataParameter object.
		/// </summary>
		/// <returns>A new
		/// IDbDataParameter
		/// object.</returns>
		public tsDbDataParameter CreateParameter()
		{
			return new tsDbDataParameter();
		}

		/// <summary>
		/// Gets or sets the IDbTransaction the DataCommand uses.
		/// </summary>
		/// <value>The
		/// IDbTransaction the DataCommand uses.</value>
		public tsDbTransaction Transaction
		{
			get { return null; }
			set { }
		}

		/// <summary>
		/// At this moment there is no implementation available, yet there is support for this function
		/// but it will throw an exception in runtime.
		/// </summary>
		public void Cancel()
		{
			throw new tsDbCommandException("function currently not supported.");
		}
		
		/// <summary>
		/// The header lists the current Parameters, so parameters must be added before Prepare; for
		/// StoredProcedure the header is built and then not used.
		/// </summary>
		public void Prepare()
		{
			if (_connection == null)
			{
				throw new tsDbCommandException("invalid connection.");
			}

			string storedProcedure = SetupCreate();

			switch (_commandType)
			{
				case CommandType.TableDirect:
					// The command text is taken as a table name, so "Orders" becomes "... AS
					// select * from Orders".
					storedProcedure += "select * from " + _commandText;
					GenerateStoredProcedure(storedProcedure);
					break;
				case CommandType.Text:
					storedProcedure += _commandText;
					GenerateStoredProcedure(storedProcedure);
					break;
				case CommandType.StoredProcedure:
					//assume we are calling a "special" method, not a regular sp
					InterpretCommandText();
					break;
			}
		}

		private CommandType _commandType = CommandType.Text;
		/// <summary>
		/// CommandType Text is used to setup a applicationSql method, otherwise this set as StoredProcedure.
		/// </summary>
		public CommandType CommandType
		{
			get
			{
				return _commandType;
			}
			set
			{
				_commandType = value;
			}
		}

		public IDataReader ExecuteReader(CommandBehavior behavior)
		{
			return ExecuteReader();
		}

		public IDataReader ExecuteReader()
		{
			if (_connection == null)
			{
				throw new tsDbCommandException("invalid connection.");
			}

			tsDataReader dataReader = new tsDataReader();

			int recordsAffected = 0;
			object result = Execute (out recordsAffected);
			// A result that is not a DataSet, including null, gives a reader with no result set,
			// so Read returns false and FieldCount is 0.
			if (result is DataSet)
			{
				dataReader.Fill((DataSet) result, recordsAffected, _connection);
			}
			else
			{
				dataReader.Fill(null, recordsAffected, _connection);
			}
			dataReader.RowSetSize = RowSetSize;
			
			return dataReader;
		}

		public object ExecuteScalar()
		{
			if (_connection == null)
			{
				throw new tsDbCommandException("invalid connection.");
			}

			DataSet resultSet;
			int recordsAffected = 0;
			// The cast requires Execute to return a DataSet or null; the value returned is the
			// first column of the first row of the first table, or null when there is none.
			resultSet = (DataSet) Execute(out recordsAffected);
			if (resultSet != null && resultSet.Tables.Count > 0 && resultSet.Tables[0].Rows.Count > 0)
			{
				return resultSet.Tables[0].Rows[0][0];
			}

			return null;
		}

		public int ExecuteNonQuery()
		{
			if (_connection == null)
			{
				throw new tsDbCommandException("invalid connection.");
			}

			int recordsAffected = 0;
			Execute (out recordsAffected);
			return recordsAffected;
		}

		public int CommandTimeout
		{
			get {return 0;}
			set {}
		}

		IDbDataParameter IDbCommand.CreateParameter()
		{
			return new tsDbDataParameter();
		}
		
		/// <summary>
		/// Only tsDbConnection is accepted, because Prepare and PrepareParameters need its
		/// DataBridge.
		/// </summary>
		IDbConnection IDbCommand.Connection 
		{
			get
			{
				return _connection;
			}
			set
			{
				IDbConnection locConnection = value;
				if (locConnection is tsDbConnection)
				{
					_connection = locConnection as tsDbConnection;
					return;
				}

				throw new tsDbCommandException("Connection is not a valid type.  This command object cannot use this type of connection.");
			}
		}
		
		private UpdateRowSource _updateMethod = UpdateRowSource.Both;
		public UpdateRowSource UpdatedRowSource
		{
			get
			{
				return _updateMethod;
			}
			set
			{
				_updateMethod = value;
			}
		}

		private string _commandText = null;
		public string CommandText
		{
			get
			{
				return _commandText;
			}		
			set
			{
				_commandText = value;
			}
		}
		
		IDataParameterCollection IDbCommand.Parameters
		{
			get  { return _dataParameterCollection;}
		}

		IDbTransaction IDbCommand.Transaction
		{
			get  { return null;}
			set {}
		}

		private StoredProcedure _storedProcedure = null;
		private string _cachedStatement = "";
		/// <summary>
		/// Skips regeneration when the query matches the cached statement; only statements without
		/// '@' are cached, so text naming a parameter is regenerated on every Prepare. Either way
		/// the method name becomes "sp", matching the procedure name SetupCreate writes.
		/// </summary>
		private void GenerateStoredProcedure(string query)
		{
			if (query == _cachedStatement)
			{
				_storedProcedureContainer = _storedProcedure.spClass;
				_storedProcedureName = "sp";
				return;
			}

			SystemStoredProcedures.GenerateStoredProcedure (query, _connection.DataBridge, ref _storedProcedure);

			_storedProcedureContainer = _storedProcedure.spClass;
			_storedProcedureName = "sp";

			if (query.IndexOf("@") == -1)
			{
				_cachedStatement = query;
			}
		}

		/// <summary>
		/// Walks the method's parameters in order, and for each one before an IDataBridge parameter
		/// looks up the command parameter by the name TranslateParamsForDisplay gives and adds its
		/// converted value. A bridge parameter ends the walk and receives the connection's
		/// DataBridge, and a trailing 0 fills the records-affected slot. For a method (a, b,
		/// IDataBridge, out int) the list is [a, b, bridge, 0].
		/// </summary>
		private ArrayList PrepareParameters(MethodInfo info)
		{
			ArrayList parameters = new ArrayList();

			ParameterInfo[] paramInfo = info.GetParameters();
			ParameterInfo locParamInfo = null;
			foreach(ParameterInfo current in paramInfo)
			{
				locParamInfo = current;
				//check if it is the last param
				if (current.ParameterType ==
					typeof(Sage.Data.CRE.IDataBridge))
				{
					//an IDataBridge is the rest of the parameters
					//so stop iterating through the params
					break;
				}

				object actualParameterValue = null;

				string inputParameterName = StoredProcedure.TranslateParamsForDisplay(current.Name);
				tsDbDataParameter parameter = this.Parameters[inputParameterName];
									
				actualParameterValue = parameter.GetConvertedValue();
				parameters.Add(actualParameterValue);
				
			}

			int recordsAffected = 0;
			if (locParamInfo.ParameterType ==
				typeof(Sage.Data.CRE.IDataBridge))
			{
				parameters.Add(_connection.DataBridge);
			}
			
			parameters.Add(recordsAffected);
			return parameters;
		}

		private Assembly _systemStoredProceduresAssembly = null;
		/// <summary>
		/// Acts only when a method name exists without a container, as after one- or two-segment
		/// StoredProcedure text, creating SystemStoredProcedures from this assembly and caching
		/// that assembly for GetMethod.
		/// </summary>
		private void PrepareContainer()
		{
			if ((_storedProcedureContainer == null) && (_storedProcedureName != null))
			{
				if (_systemStoredProceduresAssembly == null)
				{
					_systemStoredProceduresAssembly = this.GetType().Assembly;
				}
				object instance = _systemStoredProceduresAssembly.CreateInstance("Sage.Data.CRE.SystemStoredProcedures");
				_storedProcedureContainer = instance;
			}
		}

		/// <summary>
		/// Looks the trimmed name up as a public method on the container's type; an overloaded name
		/// makes Type.GetMethod throw AmbiguousMatchException. If it is missing, a
		/// SystemStoredProcedures instance from the cached assembly is tried, and the provider file
		/// is loaded only when nothing is cached yet; that instance becomes the container if it has
		/// the method, otherwise a DataException follows.
		/// </summary>
		private MethodInfo GetMethod()
		{
			if (_storedProcedureContainer == null || _storedProcedureName == null)
			{
				return null;
			}

			MethodInfo info = _storedProcedureContainer.GetType().GetMethod(_storedProcedureName.Trim());
			
			if (info == null)
			{
				if (_systemStoredProceduresAssembly == null)
				{
					_systemStoredProceduresAssembly = System.Reflection.Assembly.LoadFile(Path.Combine(Sage.Configuration.Paths.SharedFolder, SYSTEM_STOREDPROCEDURES));
				}
				object instance = _systemStoredProceduresAssembly.CreateInstance("Sage.Data.CRE.SystemStoredProcedures");
				if (instance != null)
				{
					info = instance.GetType().GetMethod(_storedProcedureName);
					if (info != null)
					{
						_storedProcedureContainer = instance;
					}
				}
			}

			if (info == null)
			{
				throw new DataException(string.Format("Unable to locate stored procedure method {0} in {1}", _storedProcedureName, _storedProcedureContainer.GetType().FullName));
			}

			return info;
		}

		private object _storedProcedureContainer = null;
		private string _storedProcedureName = null;
		/// <summary>
		/// Picks container and method by segment count: "path;Class;Method" loads the assembly at
		/// the resolved path and creates Class; "x;Method" and "Method" leave the container null
		/// for PrepareContainer to fill; four segments with "stream" second take the method from
		/// the fourth and the container from GetInstance. Any other count leaves the previous
		/// container and name unchanged.
		/// </summary>
		private void InterpretCommandText()
		{
			string[] segments = _commandText.Split (';');

			if (segments.Length == 4 && segments[1] == "stream")
			{
				_storedProcedureName = segments[3];
				_storedProcedureContainer = SystemStoredProcedures.GetInstance(_commandText, Connection.DataBridge);
			}

			if (segments.Length == 3)
			{
				//a dll is specified, so use reflection to create an instance of the caller
				Assembly storedProcedureAssembly = System.Reflection.Assembly.LoadFrom(Sage.Configuration.PathRegistrar.ResolveUrl(segments[0]));
				_storedProcedureContainer = storedProcedureAssembly.CreateInstance(segments[1]);
				_storedProcedureName = segments[2];				
			}
			else if (segments.Length == 2)
			{
				//no dll is specified, so use the system stored procedures
				_storedProcedureContainer = null;
				_storedProcedureName = segments[1];
			}
			else if (segments.Length == 1)
			{
				//no class is specified, so use the system stored procedures
				_storedProcedureContainer = null;
				_storedProcedureName = segments[0];						
			}
		}

		private string SetupCreate()
		{
			bool hasParameters = false;
			string result = "CREATE PROCEDURE sp (";
			foreach (tsDbDataParameter parameter in this.Parameters)
			{
				result += parameter.ParameterName + " " + parameter.CoreType + ", ";
				hasParameters = true;
			}
			if (hasParameters)
			{
				result = result.Substring(0, result.Length -2);
			}
			result +=") AS ";

			return result;
		}
	}
}
