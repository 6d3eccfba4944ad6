using System.Data;

namespace Sage.Business.CRE
{
	/// <summary>
	/// Helper methods for adding, finding and removing rows in DataSets.
	/// </summary>
	internal class DataSetHelper
	{
        public DataSetHelper()
        {
        }

		public static void AddRowToDataSet( TableMetaData tableData, DataRow row, DataSet dataSet, bool rowStateShouldBeAdded )
		{
			// Get the destination table from the DataSet.  If the table
			// does not exist yet, it is created from the row's table.
			DataTable destInfoTable = GetDataTable( tableData, dataSet, row );
			DataRow newRow = destInfoTable.NewRow();
			// Values are copied by position, so the destination table must have the same column
			// order as the source row's table.
			newRow.ItemArray = row.ItemArray;
			destInfoTable.Rows.Add( newRow );
			// Change this newly added row state to unchanged if the
			// state is not dirty.
			if( rowStateShouldBeAdded == false )
			{
				// Accepting the new row leaves it Unchanged, so a later update would not insert
				// it.
				newRow.AcceptChanges();
			}
		}

		public static void RemoveRowFromDataSet( TableMetaData tableData, DataRow row, DataSet dataSet )
		{
			DataRow foundRow = null;
			bool rowFound = DataSetHelper.FindRowInDataSet( tableData, row, dataSet, out foundRow );
			// If a related destination got to this point and 
			// the destination row is not found, an error occured
			// in an earlier step and the operation was not
			// cancelled.  This error should never happen.
			if( rowFound )
			{
				// An Added row is removed from the table by Delete alone, while a row that is not
				// Added is only marked Deleted and needs AcceptChanges to leave the table.
				if( foundRow.RowState == DataRowState.Added )
				{
					// The row just needs to be deleted, the changes have not
					// yet been committed
					foundRow.Delete();
				}
				else
				{
					// After AcceptChanges the row is gone from the table and no delete is left
					// pending for an update.
					foundRow.Delete();
					// Need to accept changes because the table has been moved
					// over to the destination table and accept the delete
					foundRow.AcceptChanges();
				}
			}
		}

		public static void RemoveRowFromDataTable( TableMetaData tableData, DataRow row, DataTable table )
		{
			DataRow foundRow = null;
			bool rowFound = DataSetHelper.FindRowInDataTable( tableData, table, row, out foundRow );
			if( rowFound )
			{
				if( foundRow.RowState == DataRowState.Added )
				{
					// The row just needs to be deleted, the changes have not
					// yet been committed
					foundRow.Delete();
				}
				else
				{
					foundRow.Delete();
					// Need to accept changes because the table has been moved
					// over to the destination table and accept the delete
					foundRow.AcceptChanges();
				}
			}
		}

		public static bool FindRowInDataSet( TableMetaData tableData, DataRow row, DataSet dataSet, out DataRow foundRow )
		{
			foundRow = null;
			DataTable sourceTable = null;
			// Tables are matched by the configured table name, not by the row's own table name.
			bool tableFound = DataSetHelper.FindTableInDataSet( tableData.TableName, dataSet, out sourceTable );
			if( tableFound )
			{
				return FindRowInDataTable( tableData, sourceTable, row, out foundRow );
			}
			return false;
		}

		public static bool FindTableInDataSet( string tableName, DataSet dataSet, out DataTable table )
		{
			table = null;
			int count = dataSet.Tables.Count;
			bool tableFound = false;
			int i;
			for( i = 0; i < count; i++ )
			{
				// The comparison is exact and case-sensitive; the first table with that name is
				// used.
				if( dataSet.Tables[i].TableName == tableName )
				{
					tableFound = true;
					break;
				}
			}
			if( tableFound )
			{
				table = dataSet.Tables[i];
			}
			return tableFound;
		}

		public static DataColumn[] PrimaryKey( TableMetaData tableData, System.Data.DataTable table )
		{
			// Get a list of primary key columns and their values.
			string[] columns = tableData.PrimaryKeyColumns;
			DataColumn[] primaryKey = new DataColumn[columns.Length];
			for( int i = 0; i < columns.Length; i++ )
			{
				string column = columns[i].ToString();
				// A key column missing from the table gives a null entry in the array.
				primaryKey[i] = table.Columns[column];
			}
			return primaryKey;
		}

		private static DataTable GetDataTable(TableMetaData tableData, DataSet dataSet, DataRow row)
		{
			DataTable sourceTable = null;
			bool tableFound = DataSetHelper.FindTableInDataSet( tableData.TableName, dataSet, out sourceTable );
			if( tableFound == false )
			{
				// Only the schema is cloned, without rows, and the key is set so Rows.Find works
				// in later lookups.
				sourceTable = row.Table.Clone();
				sourceTable.TableName = tableData.TableName;
				sourceTable.PrimaryKey = DataSetHelper.PrimaryKey( tableData, sourceTable );
				dataSet.Tables.Add( sourceTable );
			}
			return sourceTable;
		}

		private static bool FindRowInDataTable( TableMetaData tableData, DataTable table, DataRow row, out DataRow foundRow )
		{
			string[] columns = tableData.PrimaryKeyColumns;
			object[] primaryKey = new object[columns.Length];
			for( int i = 0; i < columns.Length; i++ )
			{
				string column = columns[i].ToString();
				object value = row[column];
				primaryKey[i] = value;
			}
			// Find needs the table's primary key to have the same columns in the same order as
			// PrimaryKeyColumns; with no primary key set it throws.
			foundRow = table.Rows.Find( primaryKey );
			if( foundRow != null )
			{
				return true;
			}
			return false;
		}
	}
}
