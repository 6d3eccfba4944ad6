/*
 * Wraps database connections for three backends (SQL Server, OLE DB and the tsDb "Solvinor"
 * provider) and reads schema information from them to drive bound component generation. A caller
 * first calls Connect for one backend type, then uses UpdateList, GetColumns or GetDatabases to
 * fill lists, or Update to build a schema DataTable and pass it to an IGenerateBoundComponents
 * implementation. Each backend has its own connection field, and the enum value passed to each
 * method picks which one is used. So calls must name the same type that was connected, or the null
 * connection for that type is dereferenced.
 */
using System;
using System.Data;
using System.Collections;
using System.Data.SqlClient;
using System.Data.OleDb;
using System.IO;
using System.Reflection;
using Sage.Data.CRE;

namespace Sage.Data
{
	/// <summary>
	/// Implemented by callers that turn a schema table into components; Update hands it the table,
	/// this engine and the binder whose settings are being bound.
	/// </summary>
	public interface IGenerateBoundComponents 
	{
		void Generate(DataTable table, BinderEngine engine, BinderBase binderObject);
	}

	public class BinderEngine
	{
		private System.Data.IDbConnection _sqlConnection = null;
		private System.Data.IDbConnection _tsdbConnection = null;
		private System.Data.IDbConnection _oleDbConnection = null;
		
		private string _uid = "";
		private string _pwd = "";
		private string _connectionType = "";

		private string _dbq = "";
		private string _server = "";

		/// <summary>
		/// Only affects Solvinor calls: System mode reads table names and field definitions with
		/// the system procedures, while Data mode uses the data-table procedures.
		/// </summary>
		private DataMode _mode = DataMode.Data;
		public DataMode Mode
		{
			get
			{ 
				return _mode;
			}
			set 
			{
				_mode = value;
			}
		}

		public IDbConnection TSDbConnection
		{
			get
			{ 
				return _tsdbConnection;
			}
			set 
			{
				_tsdbConnection = value;
			}
		}
		public IDbConnection OLEDBConnection
		{
			get
			{
				return _oleDbConnection;
			}
			set
			{
				_oleDbConnection = value;
			}
		}

		public IDbConnection SQLConnection
		{
			get
			{
				return _sqlConnection;
			}
			set
			{
				_sqlConnection = value;
			}
		}

		public string User
		{
			get 
			{
				return _uid;
			}
			set
			{
				_uid = value;
			}
		}

		public string Password
		{
			get 
			{
				return _pwd;
			}
			set
			{
				_pwd = value;
			}
		}

		public string connectionType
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

		public string Database
		{
			get 
			{
				return _dbq;
			}
			set
			{
				_dbq = value;
			}
		}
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

		public enum DataMode
		{
			System,
			Data
		}

		/// <summary>
		/// SqlServer and Integrated are aliases of SQLServer, and System is an alias of Solvinor,
		/// so the switches below handle them through those three case labels.
		/// </summary>
		public enum ConnectionType
		{
			SQLServer,
			OleDb,
			Solvinor,
			SqlServer = SQLServer, Integrated = SQLServer, System = Solvinor
		}
		
		/// <summary>
		/// The stored credentials are cleared for every call, but only the connection matching type
		/// is closed and set to null.
		/// </summary>
		public void Disconnect(ConnectionType type)
		{
			_uid = "";
			_pwd = "";
			_server = "";
			_dbq = "";
			switch(type)
			{
				case ConnectionType.SQLServer:
					if(SQLConnection != null)
						SQLConnection.Close();
					SQLConnection = null;
					break;
				case ConnectionType.Solvinor: 
					if(TSDbConnection != null)
						TSDbConnection.Close();
					TSDbConnection = null;
					break;
				case ConnectionType.OleDb:
					if(OLEDBConnection != null)
						OLEDBConnection.Close();
					OLEDBConnection = null;
					break;
			}
		}

		/// <summary>
		/// A null databaseLocation throws NullReferenceException from the Length check rather than
		/// ArgumentException. Credentials are stored before opening, so they stay set even if Open
		/// throws. Any open connection of the same kind is closed and replaced.
		/// </summary>
		public void Connect(ConnectionType type, string userId, string password, string connectionType, string server, string databaseLocation)
		{
			if (databaseLocation.Length == 0)
			{
				throw new ArgumentException("database cannot be empty.");
			}
			_uid = userId;
			_pwd = password;
			_connectionType = connectionType;
			_server = server;
			_dbq = databaseLocation;
				
			switch(type)
			{
				case ConnectionType.SQLServer:
					if(SQLConnection != null)
						SQLConnection.Close();
					// Placeholders are reordered: {0} is server and {3} is the catalog, so for
					// example server "srv" and database "db" give Data Source=srv;Initial
					// Catalog=db.
					SQLConnection = new SqlConnection(string.Format("UID={1};PWD={2};Data Source={0};Initial Catalog={3};", server, userId, password, databaseLocation));
					SQLConnection.Open();
					break;
				case ConnectionType.Solvinor: 
					if(TSDbConnection != null)
						TSDbConnection.Close();
					TSDbConnection = new tsDbConnection();
					TSDbConnection.ConnectionString = string.Format(@"devid={4};dbq={0};Provider={1};uid={2};pwd={3};", databaseLocation, connectionType, userId, password, @"{YOUR-DEVELOPER-ID}");

					TSDbConnection.Open();
					break;
				case ConnectionType.OleDb:
					if(OLEDBConnection != null)
						OLEDBConnection.Close();
					OLEDBConnection = new OleDbConnection(string.Format("Provider={0};Data Source={1};User ID={2};Password={3};", connectionType, databaseLocation, userId, password));
					OLEDBConnection.Open();
					break;
			}
		}
		/// <summary>
		/// With addTable true, table "Orders" and column "Id", the entry is "Orders.Id"; otherwise
		/// just "Id".
		/// </summary>
		public string[] GetColumns(string tableName, ConnectionType type, bool addTable)
		{
			ArrayList a = new ArrayList();
			switch(type)
			{
				case ConnectionType.SQLServer:
					SqlCommand s = (SqlCommand)SQLConnection.CreateCommand();
					s.Parameters.Add("@table_name", tableName);
					// Index 3 is the COLUMN_NAME column of the sp_columns result set.
					ExecuteCommand(s, "sp_columns", 3, a, addTable ? tableName + "." : "");
					break;
				case ConnectionType.Solvinor:
					if(Mode == DataMode.System)
					{
						tsDbCommand c = (tsDbCommand)TSDbConnection.CreateCommand();
						c.Parameters.Add(new tsDbDataParameter("@TableName", tableName));
						ExecuteCommand(c, "sp_getFieldDefinitions", 0, a, addTable ? tableName + "." : "");
					}
					else
					{
						tsDbCommand c = (tsDbCommand)TSDbConnection.CreateCommand();
						c.Parameters.Add(new tsDbDataParameter("@TableName", tableName));
						c.Parameters.Add(new tsDbDataParameter("@Type", "SYSTEM"));
						ExecuteCommand(c, "sp_getSchemaData", 0, a, addTable ? tableName + "." : "");
					}
					break;
				case ConnectionType.OleDb:
					// The restriction array is catalog, schema, table, column, so only the table
					// is filtered; row index 3 is COLUMN_NAME.
					DataTable t = ((OleDbConnection)OLEDBConnection).GetOleDbSchemaTable(System.Data.OleDb.OleDbSchemaGuid.Columns, new object[]{null, null, tableName, null});
					foreach(DataRow dr in t.Rows)
						a.Add((addTable ? tableName + "." : "") + dr[3].ToString());
					break;
			}
			return (string[]) a.ToArray(typeof(System.String));
		}
		

		/// <summary>
		/// Only SQL Server fills the list; for other types the list is left unchanged.
		/// </summary>
		public void GetDatabases(ConnectionType type, IList list)
		{
			switch(type)
			{
				case ConnectionType.SQLServer:
					SqlCommand s = (SqlCommand)SQLConnection.CreateCommand();
					s.CommandText = "sp_databases";
					s.CommandType = System.Data.CommandType.StoredProcedure;
					IDataReader reader = s.ExecuteReader();
					while(reader.Read())
					{
						string name = reader.GetString(0);
						list.Add(name);
					}
					reader.Close();
					break;
				default:
					break;
			}
		}

		public void UpdateList(IList list, ConnectionType type)
		{
			
			switch(type)
			{
				case ConnectionType.SQLServer:
					SqlCommand s = (SqlCommand)SQLConnection.CreateCommand();
					s.Parameters.Add("@table_type", "'TABLE'");
					// Index 2 is the TABLE_NAME column of the sp_tables result set.
					ExecuteCommand(s, "sp_tables", 2, list, "");
					
					break;
				case ConnectionType.Solvinor:
					IDbCommand c = TSDbConnection.CreateCommand();
					if(Mode == DataMode.System)
						ExecuteCommand(c, "sp_getTableNames", 0, list, "");
					else
						ExecuteCommand(c, "sp_getDataTableNames", 0, list, "");
					break;
				case ConnectionType.OleDb:
					// The fourth restriction limits results to user tables, and row index 2 is
					// TABLE_NAME.
					DataTable t = ((OleDbConnection)OLEDBConnection).GetOleDbSchemaTable(System.Data.OleDb.OleDbSchemaGuid.Tables,
						new object[]{null, null, null, "TABLE"});
					foreach(DataRow dr in t.Rows)
						list.Add(dr[2].ToString());
					break;
			}
		}
		
		/// <summary>
		/// If type matches no case, t stays null and the generator receives null.
		/// </summary>
		public	void Update(ConnectionType type, string queryText, IGenerateBoundComponents componentGenerator, BinderBase binderObject)
		{
			DataTable t = null;
			switch(type)
			{
				case ConnectionType.SQLServer:
					t = GetSchema(SQLConnection.CreateCommand(), queryText);
					break;
				case ConnectionType.Solvinor:
					t = GetSolvinorSchema(queryText);
					break;
				case ConnectionType.OleDb:
					t = GetSchema(OLEDBConnection.CreateCommand(), queryText);
					break;
			}
			componentGenerator.Generate(t, this, binderObject);
		}
		
		/// <summary>
		/// Runs commandName as a stored procedure and adds the string in column index of each row,
		/// with prepend in front, to list.
		/// </summary>
		private void ExecuteCommand(IDbCommand command, string commandName, int index, IList list, string prepend)
		{
			command.CommandText = commandName;
			command.CommandType = System.Data.CommandType.StoredProcedure;
			IDataReader reader = command.ExecuteReader();
			while(reader.Read())
			{
				list.Add(prepend + reader.GetString(index));
			}
			reader.Close();
		}
		
		/// <summary>
		/// Existing targets are not overwritten; that exception and any other is discarded, so the
		/// caller never learns whether the copy happened.
		/// </summary>
		private void CopyFile(string source, string target, string file)
		{	
			try
			{				
				File.Copy(Path.Combine(source, file), Path.Combine(target, file), false);
			}
			catch
			{
			}
		}

		/// <summary>
		/// For example "Orders.Total?" becomes "Orders_Totalqmark".
		/// </summary>
		public string CleanName(string name)
		{
			name = name.Replace("?", "qmark");
			name = name.Replace(".", "_");
			return name;
		}

		/// <summary>
		/// The query is wrapped in a procedure body so the parser can return a StoredProcedure
		/// whose table names and select fields are read.
		/// </summary>
		private System.Data.DataTable GetSolvinorSchema(string queryText)
		{
			xSQLController ctl = new xSQLController();
			ArrayList bigSP = ctl.Parse(String.Format("create procedure temp () as {0}", queryText));
			StoredProcedure procedure = (StoredProcedure)bigSP[0];
			// Column names are qualified with their table only when the query uses more than one
			// table, matching how SelectFields are compared below.
			bool includeTableName = procedure.TableNames.Count > 1;
			System.Data.DataTable retVal = null;
			foreach(string tableName in procedure.TableNames)
			{
				tsDbCommand command = (tsDbCommand)TSDbConnection.CreateCommand();
				command.CommandText = "sp_getSchemaData";
				command.CommandType = System.Data.CommandType.StoredProcedure;
				command.Parameters.Add(new tsDbDataParameter("@TableName", tableName));
				command.Parameters.Add(new tsDbDataParameter("@Type", "SYSTEM"));
				int recs = 0;

				DataSet ds = (DataSet)command.Execute(out recs);
				System.Data.DataTable t = ds.Tables[0];
				ArrayList removing = new ArrayList();

				foreach(DataRow row in t.Rows)
				{
					// Format order puts the separator between table and column, so two tables give
					// "Orders.Id" and one table gives "Id".
					string s =  String.Format("{0}{2}{1}", includeTableName ? tableName : "", row["ColumnName"], includeTableName ? "." : "");
					if(!procedure.SelectFields.Contains(s))
						removing.Add(row);
					else
						row["ColumnName"] = s;
				}

				// Rows are removed in a second pass because the row collection cannot change while
				// it is being enumerated.
				foreach(DataRow row in removing)
					t.Rows.Remove(row);

				// The first table's result becomes the returned table; later tables' rows are
				// copied in by value, which assumes every result has the same columns. With no
				// tables the result is null.
				if(retVal == null)
					retVal = ds.Tables[0];
				else
				{
					foreach(DataRow row in t.Rows)
						retVal.Rows.Add(row.ItemArray);
				}
			}
			return retVal;
		}

		private System.Data.DataTable GetSchema(System.Data.IDbCommand command, string queryText)
		{
			command.CommandText = queryText;
			command.CommandType = System.Data.CommandType.Text;
			IDataReader reader = command.ExecuteReader();

			
			// The schema table has one row per result column of the query, not the data rows.
			DataTable t = reader.GetSchemaTable();
			reader.Close();
			return t;
		}
		/// <summary>
		/// type must be a name Type.GetType can resolve to a type with public static MaxValue and
		/// MinValue fields; "System.Int16" sets the range to -32768 through 32767.
		/// </summary>
		public void NumericComponent(Syncfusion.Windows.Forms.Grid.GridStyleInfo info, string type)
		{
			Type t;

			t = Type.GetType(type);
			info.ValidateValue.NumberRequired = true;
			info.ValidateValue.Maximum = (double)(Convert.ChangeType(t.GetField("MaxValue").GetValue(t), typeof(double)));
			info.ValidateValue.Minimum = (double)(Convert.ChangeType(t.GetField("MinValue").GetValue(t), typeof(double)));
		}
	}
}
