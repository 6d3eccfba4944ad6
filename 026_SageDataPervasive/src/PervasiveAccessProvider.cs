/*
 * Supplies Pervasive PSQL connections and data adapters to the DataAccessProvider base, and sets
 * up each adapter's update commands through a command builder that quotes identifiers with double
 * quotes. For deletes, a RowUpdating handler swaps the generated command text for a literal DELETE
 * keyed only on the table's primary-key columns. It takes each key value from the command's
 * parameters, matched by source column.
 */
using System;
using System.Data;
using Pervasive.Data.SqlClient;
using Sage.Data.AOF;

namespace Sage.Data.Pervasive {
  public class PervasiveAccessProvider : DataAccessProvider {
        public PervasiveAccessProvider() { }

        protected override IDbConnection CreateConnection(string connectionString) {
                return new PsqlConnection(connectionString);
        }

        protected override IDbDataAdapter CreateDataAdapter(IDbCommand selectCommand) {
                return new PsqlDataAdapter((PsqlCommand) selectCommand);
        }

        protected override void BuildUpdateCommands(IDbDataAdapter adapter) {
                PsqlDataAdapter pervasiveAdapter = (PsqlDataAdapter) adapter;
    PsqlCommandBuilder pervasiveBuilder = new PsqlCommandBuilder(pervasiveAdapter);
    // The handler runs for each row the adapter updates, so delete rewriting applies to every
    // Update call on this adapter.
    pervasiveAdapter.RowUpdating += new PsqlRowUpdatingEventHandler(this.RowUpdating);
    pervasiveBuilder.QuotePrefix = pervasiveBuilder.QuoteSuffix = "\"";
        }

    private void RowUpdating(object sender, PsqlRowUpdatingEventArgs args) {
      if (args.StatementType == StatementType.Delete) {
        DataTable table = args.Row.Table;
        DataColumn[] primaryKeys = table.PrimaryKey;
        // With no primary key, an unnamed table or a hidden first key column, the builder's own
        // delete command is left unchanged.
        if ((primaryKeys.Length > 0) && (table.TableName.Length > 0) && (primaryKeys[0].ColumnMapping != MappingType.Hidden)) {
          string deleteSQL = "Delete from \"" + table.TableName.Replace("\"", "\"\"") + "\" where ";
          for (int i = 0; i < primaryKeys.Length; i++) {
            if (i > 0)
              deleteSQL += " AND ";
            // Values are inlined as string literals with single quotes doubled, so a key value
            // O'Brien becomes 'O''Brien'.
            deleteSQL += primaryKeys[i] + " = '" + _GetKeyValue(primaryKeys[i].ToString(), args.Command.Parameters).Replace("'", "''") + "'";
          }
          args.Command.CommandText = deleteSQL;
        }
      }
    }

    private string _GetKeyValue(string keyColumn, PsqlParameterCollection parameters) {
      for (int i = 0; i < parameters.Count; i++) {
        // The first parameter whose SourceColumn matches is used.
        if (parameters[i].SourceColumn == keyColumn) {
          // DateTime keys keep only the date part, as yyyy-MM-dd.
          if (parameters[i].DbType == DbType.DateTime)
            return ((DateTime) System.Convert.ChangeType(parameters[i].Value,
                                                                               typeof (DateTime))).ToString("yyyy-MM-dd");
          return parameters[i].Value.ToString();
        }
      }
      string error = "PervasiveAccessProvider::_GetKeyValue(): Could not find parameter value for " + keyColumn;
      throw new System.ApplicationException(error);
    }
  }
}
