/*
 * Builds parameterized insert, update and delete commands for a tsDbDataAdapter from the shape of
 * its select command. When the select is plain text, it wraps the text in a create-procedure
 * statement and parses it with xSQLController into one StoredProcedure. It then reads column names
 * and types for each table through sp_getFieldDefinitions, writes the three SQL texts and assigns
 * them to the adapter. When the adapter's commands are stored procedures, it instead adds their
 * declared parameters read through sp_getStoredProcedureParameters, mapping aliases from the
 * select's original query. The _connection field must be set before ProcessSelectCommand,
 * CreateCommands or RetrieveSelectFields run, and GenerateCommands and ProcessStoredProcedure each
 * set it first.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Data;
using System.ComponentModel;

namespace Sage.Data.CRE
{
	/// <summary>
	/// Summary description for tsDbCommandBuilder.
	/// </summary>
	[ToolboxItem(false)]
	public class tsDbCommandBuilder : Component
	{
		#region Private Data Members

		/// <summary>
		/// Column names of the sp_getFieldDefinitions result; the same names are reused for the
		/// local fieldDefinitions table.
		/// </summary>
		private const string NAME= "Name";
		private const string DATATYPE= "DataType";
		private const string DOT_REPLACEMENT = "_DOT_REPLADCFEMENT_";
		/// <summary>
		/// The command fields start as empty commands, so the Get*Command methods return a command
		/// object even before any generation has run.
		/// </summary>
		private tsDbCommand _selectCommand = new tsDbCommand();
		private tsDbCommand _insertCommand = new tsDbCommand();
		private tsDbCommand _deleteCommand = new tsDbCommand();
		private tsDbCommand _updateCommand = new tsDbCommand();
		private tsDbDataAdapter _dataAdapter = null;
		private IContainer _parentContainer = null;
		private IDbConnection _connection = null;


		#endregion

		#region Constructor/Destructor

		/// <summary>
		/// The container is kept because CreateCommands passes it to every parameter it creates.
		/// </summary>
		public tsDbCommandBuilder(IContainer container)
		{
			_parentContainer = container;
			container.Add(this);
			this.InitializeComponent();
		}
		#endregion

		#region Public Properties

		public tsDbDataAdapter DataAdapter
		{
			get{ return _dataAdapter;}
			// Setting the adapter starts generation at once, so a null adapter or one without a
			// SelectCommand throws a DataException here.
			set{ _dataAdapter = value; GenerateCommands();}
		}

		#endregion

		#region Public Methods

		public tsDbCommand GetDeleteCommand()
		{
			return _deleteCommand;
		}

		public tsDbCommand GetInsertCommand()
		{
			return _insertCommand;
		}

		public tsDbCommand GetUpdateCommand()
		{
			return _updateCommand;
		}

		public void RefreshSchema()
		{
			GenerateCommands();
		}

		#endregion

		#region Private Methods

		/// <summary>
		/// With this constructor _parentContainer stays null, and the generated parameters receive
		/// a null container.
		/// </summary>
		public tsDbCommandBuilder()
		{
			InitializeComponent();
		}

		/// <summary>
		/// This alternative entry point works from an already parsed procedure and a
		/// caller-supplied connection. It fills only this builder's command fields and never
		/// touches an adapter.
		/// </summary>
		public void ProcessStoredProcedure(StoredProcedure proc, IDbConnection connection)
		{
			_connection = connection;
			ProcessSelectCommand(proc);
		}

		protected void  GenerateCommands()
		{
			if (_dataAdapter == null || _dataAdapter.SelectCommand == null)
			{
				throw new DataException("DataAdapter or SelectCommand not set.");
			}

			// The text branch returns early, so the stored-procedure handling below runs only for
			// a non-text select.
			if(_dataAdapter.SelectCommand.CommandType == CommandType.Text)
			{
				_connection = _dataAdapter.SelectCommand.Connection;
				xSQLController controller = new xSQLController();

				// Only exactly one parsed procedure is accepted; zero or several results throw.
				ArrayList storedProcedures = controller.Parse(GenerateStoredProcedureText(_dataAdapter.SelectCommand));
				if (storedProcedures.Count != 1)
				{
					throw new Exception("unexpected results while parsing select command");
				}

				ProcessSelectCommand((StoredProcedure)storedProcedures[0]);

				_dataAdapter.InsertCommand = _insertCommand;
				_dataAdapter.UpdateCommand = _updateCommand;
				_dataAdapter.DeleteCommand = _deleteCommand;
				return;
			}

			// The select procedure gets its missing parameters with no alias map, because it is
			// itself the source of the aliases.
			if (_dataAdapter.SelectCommand != null && _dataAdapter.SelectCommand.CommandType == CommandType.StoredProcedure)
			{
				_connection = _dataAdapter.SelectCommand.Connection;
				AddParameters(_dataAdapter.SelectCommand, null);
			}

			// Each stored-procedure command gets a fresh GetSelectProcedure result, so the
			// original query is fetched and parsed once per command. The builder field then points
			// at the adapter's own command, while text commands leave the builder fields
			// untouched.
			if (_dataAdapter.UpdateCommand != null && _dataAdapter.UpdateCommand.CommandType == CommandType.StoredProcedure)
			{
				_connection = _dataAdapter.UpdateCommand.Connection;
				AddParameters(_dataAdapter.UpdateCommand, GetSelectProcedure());
				_updateCommand = _dataAdapter.UpdateCommand;
			}

			if (_dataAdapter.DeleteCommand != null && _dataAdapter.DeleteCommand.CommandType == CommandType.StoredProcedure)
			{
				_connection = _dataAdapter.DeleteCommand.Connection;
				AddParameters(_dataAdapter.DeleteCommand, GetSelectProcedure());
				_deleteCommand = _dataAdapter.DeleteCommand;
			}

			if (_dataAdapter.InsertCommand != null && _dataAdapter.InsertCommand.CommandType == CommandType.StoredProcedure)
			{
				_connection = _dataAdapter.InsertCommand.Connection;
				AddParameters(_dataAdapter.InsertCommand, GetSelectProcedure());
				_insertCommand = _dataAdapter.InsertCommand;
			}
		}

		/// <summary>
		/// convert our select statement into a stored procedure, which will be sent
		/// to the xsql engine.
		/// </summary>
		/// <param name="command">the select command</param>
		/// <returns>the create stored procedure statement.</returns>
		protected string GenerateStoredProcedureText(tsDbCommand command)
		{
			// For example, a parameter @Id of core type Int32 and the text "SELECT * FROM T WHERE
			// Id=@Id" give "Create Procedure sp332(@Id Int32) as SELECT * FROM T WHERE Id=@Id";
			// with no parameters the list is just "()".
			string declareParameters = @"Create Procedure sp332(";
			bool first = true;

			foreach(tsDbDataParameter parameter in command.Parameters)
			{
				if (first)
				{
					declareParameters += String.Format("{0} {1}", parameter.ParameterName,  parameter.CoreType.ToString() );
					first = false;
				}
				else
				{
					declareParameters += String.Format(", {0} {1}", parameter.ParameterName,  parameter.CoreType.ToString()  );
				}
			}

			declareParameters += String.Format(") as {0}", command.CommandText);
			return declareParameters;
		}

		protected void ProcessSelectCommand(StoredProcedure sp)
		{
			if (_connection == null)
			{
				throw new DataException("No valid database connection exists.");
			}

			DataTable fieldDefinitions = new DataTable();
			fieldDefinitions.Columns.Add(NAME);
			fieldDefinitions.Columns.Add(DATATYPE);
			tsDbCommand cmd;
			DataSet ds;

			//get the field definitions from the tables
			foreach (string sTableName in sp.TableNames)
			{
				cmd = (tsDbCommand) _connection.CreateCommand();
				cmd.CommandText = "sp_getFieldDefinitions";
				cmd.CommandType = CommandType.StoredProcedure;
				cmd.Parameters.Add( new tsDbDataParameter("@TableName", sTableName) );
				int nCount = 0;
				// The result is cast to a DataSet, and a null result stops the build with a
				// DataException.
				ds = (DataSet) cmd.Execute(out nCount);
				if (ds == null)
				{
					throw new DataException("Could not retrieve field definitions");
				}

				// With two or more tables, names are qualified as "Table.Field" (for example
				// "Orders.Id") so they match qualified select fields; with one table, bare column
				// names are stored.
				foreach (DataRow row in ds.Tables[0].Rows)
				{
					fieldDefinitions.Rows.Add(
						new object[]
							{
								sp.TableNames.Count > 1 ? String.Format("{0}.{1}", sTableName, row[NAME]): row[NAME],
								row[DATATYPE]
							});
				}
			}

			CreateCommands(sp, fieldDefinitions);
		}

		protected void CreateCommands(StoredProcedure sp, DataTable fieldDefinitions)
		{
			// This is either the select list or, for "SELECT *", every column of the first table.
			StringCollection fields = RetrieveSelectFields(sp);
				
			// New commands from _connection replace any earlier ones, so previously handed-out
			// commands are no longer the builder's.
			_insertCommand = (tsDbCommand)_connection.CreateCommand();
			_insertCommand.CommandType = CommandType.Text;
			_updateCommand = (tsDbCommand)_connection.CreateCommand();
			_updateCommand.CommandType = CommandType.Text;
			_deleteCommand = (tsDbCommand)_connection.CreateCommand();
			_deleteCommand.CommandType = CommandType.Text;

			// All table names are joined with commas into a single target list.
			string tableName = String.Join(",", (string[])sp.TableNames.ToArray(typeof(string)));
			string insertCommand = String.Format("INSERT INTO {0} \n(", tableName);
			string updateCommand = String.Format("UPDATE {0} \nSET ", tableName);
			string deleteCommand = String.Format("DELETE FROM {0}", tableName);
			string valueCommand = " \nVALUES(";
			string whereCommand = " \nWHERE ";

			bool first = true;

			foreach(string commandField in fields)
			{
				string field = commandField.Trim();
				
				// Returns null when no definition name matches the field exactly.
				Type fieldType = GetFieldType(field, fieldDefinitions);
				string paramName = "@" + field.Replace(".",DOT_REPLACEMENT);
				string paramOrigName = "@Original_" + field.Replace(".",DOT_REPLACEMENT);

				// The source column defaults to the field with dots replaced. When the
				// case-insensitive reverse alias map has the field as a key, its value is used
				// instead.
				string paramNameAlias = field.Replace(".", DOT_REPLACEMENT);

				Hashtable tableFieldMap = new Hashtable( CaseInsensitiveHashCodeProvider.Default, CaseInsensitiveComparer.Default);
				sp.GetReverseFieldAliasHash(tableFieldMap);
				if (tableFieldMap.ContainsKey(field) )
				{
					paramNameAlias = tableFieldMap[field].ToString();
				}

				// Insert and the update SET clause bind current row values. The update WHERE
				// clause and delete bind Original values, so rows are matched on their pre-edit
				// contents.
				_insertCommand.Parameters.Add(
					new tsDbDataParameter(
					_parentContainer,
					paramName,
					fieldType,
					0,
					paramNameAlias,
					ParameterDirection.Input,
					DataRowVersion.Current));

				_updateCommand.Parameters.Add(
					new tsDbDataParameter(
					_parentContainer,
					paramName,
					fieldType,
					0,
					paramNameAlias,
					ParameterDirection.Input,
					DataRowVersion.Current));
				
				_updateCommand.Parameters.Add(
					new tsDbDataParameter(
					_parentContainer,
					paramOrigName,
					fieldType,
					0,
					paramNameAlias,
					ParameterDirection.Input,
					DataRowVersion.Original));

				_deleteCommand.Parameters.Add(
					new tsDbDataParameter(
					_parentContainer,
					paramOrigName,
					fieldType,
					0,
					paramNameAlias,
					ParameterDirection.Input,
					DataRowVersion.Original));

				// For example, fields Id and Name give "INSERT INTO T \n(Id, Name) \nVALUES(@Id,
				// @Name" and "WHERE Id=@Original_Id and Name=@Original_Name".
				if (first)
				{
					insertCommand += String.Format("{0}", field);
					updateCommand += String.Format(" {0}={1}", field, paramName);
					valueCommand += String.Format("{0}", paramName);
					whereCommand += String.Format("{0}={1}", field, paramOrigName);

				}
				else
				{
					insertCommand += String.Format(", {0}", field);
					updateCommand += String.Format(", {0}={1}", field, paramName);
					valueCommand += String.Format(", {0}", paramName);
					whereCommand += String.Format(" and {0}={1}", field, paramOrigName);
				}
				first = false;
			}

			// Closing parentheses are added only here; with an empty field list the column and
			// value lists come out empty.
			_insertCommand.CommandText = String.Format("{0}) {1})", insertCommand, valueCommand);
			_updateCommand.CommandText = String.Format("{0} {1}", updateCommand, whereCommand);
			_deleteCommand.CommandText = String.Format("{0} {1}", deleteCommand, whereCommand);
		}

		/// <summary>
		/// Reads the procedure's declared parameters from the database and adds one parameter per
		/// entry the command does not have yet. sp, when present, maps fields back to select
		/// aliases.
		/// </summary>
		private void AddParameters(tsDbCommand command, StoredProcedure sp)
		{
			if (_connection == null)
			{
				throw new DataException("No valid database connection exists.");
			}
			
			// The lookup runs on the command's own connection; _connection only has to be
			// non-null.
			tsDbCommand cmd = command.Connection.CreateCommand();
			cmd.CommandText = "sp_getStoredProcedureParameters";
			cmd.CommandType = CommandType.StoredProcedure;
			cmd.Parameters.Add( new tsDbDataParameter("@StoredProcedureName", command.CommandText) );
			int nCount = 0;
			DataSet ds = (DataSet) cmd.Execute(out nCount);
			foreach (DataRow row in ds.Tables[0].Rows)
			{
				// Only parameters the command lacks are added, so existing ones keep their
				// settings.
				string paramName = (string) row["ParameterName"];
				// A parameter the command already has keeps its value and is not added twice.
				if (command.Parameters.Contains(paramName))
				{
					continue;
				}
				string paramType = (string) row[DATATYPE];
				// This reverses the naming done in CreateCommands:
				// "@Original_Orders_DOT_REPLADCFEMENT_Id" becomes "Original_Orders.Id" here, and
				// "Orders.Id" with version Original after the prefix check.
				string field = paramName.Replace("@","").Replace(DOT_REPLACEMENT,".");
				DataRowVersion version = DataRowVersion.Current;

				// The strict length test means a field named exactly "Original_" stays as it is
				// and keeps the Current version.
				if (field.Length > "Original_".Length && field.Substring(0, "Original_".Length) == "Original_")
				{
					field = field.Substring("Original_".Length, field.Length - "Original_".Length);
					version = DataRowVersion.Original;
				}

				string paramNameAlias = field;
				if (sp  != null)
				{
					Hashtable tableFieldMap = new Hashtable( CaseInsensitiveHashCodeProvider.Default, CaseInsensitiveComparer.Default);
					sp.GetReverseFieldAliasHash(tableFieldMap);
					if (tableFieldMap.ContainsKey(field) )
					{
						paramNameAlias = tableFieldMap[field].ToString();
					}
				}

				// The type comes from Type.GetType on the stored type name, which yields null when
				// the name does not resolve.
				command.Parameters.Add(
					new tsDbDataParameter( 
					paramName, 
					Type.GetType(paramType),
					0,
					paramNameAlias,
					ParameterDirection.Input,
					version));
			}
		}

		/// <summary>
		/// Performs a case-sensitive linear scan and returns the first match.
		/// </summary>
		protected Type GetFieldType(string field, DataTable fieldDefinitions)
		{
			Type fieldType = null;
			foreach (DataRow row in fieldDefinitions.Rows)
			{
				if ((string) row[NAME] == field)
				{
					fieldType = Type.GetType((string) row[DATATYPE]);
					break;
				}
			}
			return fieldType;
		}

		protected StringCollection RetrieveSelectFields(StoredProcedure sp)
		{
			StringCollection fields;
			// Only a select list holding a lone "*" triggers the lookup, and it queries only
			// TableNames[0].
			if (sp.SelectFields.Count == 1 && sp.SelectFields[0] == "*")
			{
				tsDbCommand cmd = (tsDbCommand) _connection.CreateCommand();
				cmd.CommandText = "sp_getFieldDefinitions";
				cmd.CommandType = CommandType.StoredProcedure;
				cmd.Parameters.Add( new tsDbDataParameter("@TableName", sp.TableNames[0]) );
				int nCount = 0;
				DataSet ds = (DataSet) cmd.Execute(out nCount);
				fields = new StringCollection();

				foreach (DataRow row in ds.Tables[0].Rows)
				{
					fields.Add((string)row[NAME]);
				}
			}
			else
			{
				fields = sp.SelectFields;
			}
			return fields;
		}

		/// <summary>
		/// Returns null when the select is not a stored procedure or parsing yields nothing;
		/// otherwise it returns the first procedure parsed from the stored original query text.
		/// </summary>
		private StoredProcedure GetSelectProcedure()
		{
			StoredProcedure origProc = null;
			if (_dataAdapter.SelectCommand != null && _dataAdapter.SelectCommand.CommandType == CommandType.StoredProcedure)
			{
				tsDbCommand cmd = _dataAdapter.SelectCommand.Connection.CreateCommand();
				cmd.CommandText = "sp_getOriginalQuery";
				cmd.CommandType = CommandType.StoredProcedure;
				cmd.Parameters.Add( new tsDbDataParameter("@StoredProcedure", _dataAdapter.SelectCommand.CommandText));
				string original = (string) cmd.ExecuteScalar();
				xSQLController controller = new xSQLController();

				ArrayList storedProcedures = controller.Parse(original);
				if (storedProcedures.Count > 0)
				{
					origProc = (StoredProcedure) storedProcedures[0];
				}
			}
			return origProc;
		}
		#endregion

		#region Component Designer generated code
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private Container components = null;

		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		protected void InitializeComponent() 
		{
			components = new System.ComponentModel.Container();
		}
		#endregion
	}
}
