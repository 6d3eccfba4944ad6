/*
 * Supplies SQL Server objects to the DataAccessProvider base: SqlConnection for connections and
 * SqlDataAdapter for adapters. When the adapter's delete, update or insert commands have no
 * parameters yet, it looks them up from the database by running sp_sproc_columns on the command's
 * text as a stored procedure name. Each such command is first given the select command's
 * transaction, so the lookup runs in that same transaction.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using Sage.Data.AOF;

namespace Sage.Data.Sql
{
	public class SqlAccessProvider : DataAccessProvider
	{
		public SqlAccessProvider()
		{
		}
		protected override IDbConnection CreateConnection(string connectionString)
		{
			return new SqlConnection(connectionString);
		}

		protected override IDbDataAdapter CreateDataAdapter(IDbCommand selectCommand)
		{
			return new SqlDataAdapter((SqlCommand)selectCommand);
		}

        protected override void BuildUpdateCommands(IDbDataAdapter adapter)
        {
            SqlCommandBuilder builder = new SqlCommandBuilder((SqlDataAdapter)adapter);

            // Commands that already carry parameters are left as they are. The transaction is
            // copied before the lookup because GetParameters reuses the command's transaction, and
            // SqlClient rejects a command on a connection with a pending local transaction unless
            // that transaction is assigned to it.
            if (adapter.DeleteCommand != null && adapter.DeleteCommand.Parameters.Count == 0)
            {
                adapter.DeleteCommand.Transaction = (SqlTransaction)adapter.SelectCommand.Transaction;
                FillParametersFromStoredProcedure(adapter.DeleteCommand);
            }

            if (adapter.UpdateCommand != null && adapter.UpdateCommand.Parameters.Count == 0)
            {
                adapter.UpdateCommand.Transaction = (SqlTransaction)adapter.SelectCommand.Transaction;
                FillParametersFromStoredProcedure(adapter.UpdateCommand);
            }

            if (adapter.InsertCommand != null && adapter.InsertCommand.Parameters.Count == 0)
            {
                adapter.InsertCommand.Transaction = (SqlTransaction)adapter.SelectCommand.Transaction;
                FillParametersFromStoredProcedure(adapter.InsertCommand);
            }
        }

        static void FillParametersFromStoredProcedure(IDbCommand command)
        {
            DataTable t = GetParameters(command);

            foreach(DataRow row in t.Rows)
            {
                // The @RETURN_VALUE row is skipped, so only the procedure's declared parameters
                // are added.
                if(row["COLUMN_NAME"].ToString() != "@RETURN_VALUE")
                {
                    // The source column is the parameter name without its first character. For
                    // example, "@CustomerId" maps to column "CustomerId". TYPE_NAME is parsed
                    // case-insensitively into SqlDbType; a type name that is not an enum member
                    // leaves the type to be inferred from the value. PRECISION is passed as the size.
                    SqlParameter parameter = new SqlParameter();
                    parameter.ParameterName = row["COLUMN_NAME"].ToString();
                    try
                    {
                        parameter.SqlDbType = (SqlDbType)Enum.Parse(typeof(SqlDbType), row["TYPE_NAME"].ToString(), true);
                    }
                    catch (ArgumentException)
                    {
                    }
                    parameter.Size = Convert.ToInt32(row["PRECISION"]);
                    parameter.SourceColumn = row["COLUMN_NAME"].ToString().Remove(0, 1);
                    command.Parameters.Add(parameter);
                }
            }
        }

        public static DataTable GetParameters(IDbCommand command)
        {
            SqlCommand paramsCommand = command.Connection.CreateCommand() as SqlCommand;
            paramsCommand.CommandText = "sp_sproc_columns";
            paramsCommand.CommandType = CommandType.StoredProcedure;
            // This overload infers the parameter type from the CommandText string.
            paramsCommand.Parameters.Add("@procedure_name", command.CommandText);
            paramsCommand.Transaction = (SqlTransaction)command.Transaction;

            SqlDataAdapter da = new SqlDataAdapter(paramsCommand);
            DataTable t = new DataTable();
            da.Fill(t);
            return t;
        }

	}
}
