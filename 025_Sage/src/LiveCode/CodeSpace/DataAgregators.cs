/*
 * Reduces the first table of a DataSet either to its unique rows or to a single aggregate value.
 * Distinct builds a text key from each row's values and keeps one row per key in a new
 * single-table DataSet. If copying fails, or the input has other than one table, Distinct returns
 * the input unchanged. Each Aggregates method reads the first table and computes a value over a
 * column or over the rows. UpdateDataSetWithValue then clears every table from the passed DataSet
 * and adds a one-row, one-column result table, so callers read the answer from the same object
 * they passed in.
 */
using System;
using System.Collections;
using System.Data;

namespace Sage.LiveCode.CodeSpace
{
    class Distinct
    {
        public static DataSet ApplyDistinct(DataSet dataSet)
        {
            DataSet results = dataSet;
            // Only a single-table set is processed; a set with zero or several tables comes back
            // as the same object.
            if (dataSet.Tables.Count != 1)
                return dataSet;
            try
            {
                DataTable dataTable = dataSet.Tables[0];
                // Keys are row texts. Result rows follow Hashtable enumeration order, which is not
                // guaranteed to match the source order.
                Hashtable uniqueDataRows = new Hashtable();
                
                foreach (DataRow row in dataTable.Rows)
                {
                    object[] rowItems = row.ItemArray;
                    String rowStringDesc = "";
                    foreach (object item in rowItems)
                    {
                        // A char 1 separator follows each value, so rows ("a","bc") and ("ab","c")
                        // get different keys. Values with equal text count as duplicates.
                        rowStringDesc += String.Format("{0}{1}", item.ToString(), (char)1);
                    }
                    // The first row seen for each key is the one kept.
                    if (!uniqueDataRows.Contains(rowStringDesc))
                    {
                        uniqueDataRows.Add(rowStringDesc, row);
                    }
                }

                DataTable uniqueDataTable = new DataTable(dataTable.TableName);
                // Clone copies the columns and constraints but no rows, so the kept values fit the
                // new table's schema.
                uniqueDataTable = dataTable.Clone();
                foreach (DataRow row in uniqueDataRows.Values)
                {
                    // Passing ItemArray builds a new row, because a DataRow that already belongs
                    // to the source table cannot be added to another table.
                    uniqueDataTable.Rows.Add(row.ItemArray);
                }
                DataSet uniqueDataSet = new DataSet();
                uniqueDataSet.Tables.Add(uniqueDataTable);
                results = uniqueDataSet;
            }
            catch
            {
            }
            // After any exception, results still refers to the untouched input DataSet.
            return results;
        }
    }

    class Aggregates
    {        
		/// <summary>
		/// Averages the non-null values of the column. A missing table, a missing column or a
		/// non-numeric column type yields 0.
		/// </summary>
		public static void AVG(DataSet dataSet, string fieldName)
		{
			if(dataSet.Tables.Count == 0)
			{
				UpdateDataSetWithValue(dataSet, "AVG_RESULTS", typeof(double), 0);
				return;
			}

			DataTable table = dataSet.Tables[0];
			DataColumn column = table.Columns[fieldName];
			if(column == null)
			{
				UpdateDataSetWithValue(dataSet, "AVG_RESULTS", typeof(double), 0);
				return;
			}
			
			if(! IsNumberType(column.DataType))
			{
				UpdateDataSetWithValue(dataSet, "AVG_RESULTS", typeof(double), 0);
				return;
			}

			double fieldTotal = 0.0; 
			if(table.Rows.Count > 0)
			{
				int valueCount = 0;
				foreach(DataRow row in table.Rows)
				{
					if(row[fieldName] == DBNull.Value)
						continue;
					// Convert.ChangeType turns each accepted numeric type into double, so decimal
					// and long values may lose precision.
					double aFieldValue = (double)System.Convert.ChangeType(row[fieldName], typeof(double));
                    fieldTotal += aFieldValue;
					valueCount++;
				}
                // This divides by the count of non-null values only when there are any. For example, values 2, 4
                // and 9 give 15 / 3 = 5. An empty table gives 0.
                if(valueCount > 0)
                    fieldTotal /= valueCount;
			}

            UpdateDataSetWithValue(dataSet, "AVG_RESULTS", typeof(double), fieldTotal);
		}

		public static void SUM(DataSet dataSet, string fieldName)
		{
			if(dataSet.Tables.Count == 0)
			{
				UpdateDataSetWithValue(dataSet, "SUM_RESULTS", typeof(double), 0);
				return;
			}

			DataTable table = dataSet.Tables[0];
			DataColumn column = table.Columns[fieldName];
			if(column == null)
			{
				UpdateDataSetWithValue(dataSet, "SUM_RESULTS", typeof(double), 0);
				return;
			}
			
			if(! IsNumberType(column.DataType))
			{
				UpdateDataSetWithValue(dataSet, "SUM_RESULTS", typeof(double), 0);
				return;
			}

			double fieldTotal = 0.0; 
			// Null cells are skipped, so a column of only nulls, or an empty table, sums to 0.
			foreach(DataRow row in table.Rows)
			{
			        if(row[fieldName] == DBNull.Value)
			            continue;
			        double aFieldValue = (double)System.Convert.ChangeType(row[fieldName], typeof(double));
                    fieldTotal += aFieldValue;
			}
            
            UpdateDataSetWithValue(dataSet, "SUM_RESULTS", typeof(double), fieldTotal);
		}

		public static void COUNT(DataSet dataSet)
		{
			if(dataSet.Tables.Count == 0)
			{
				UpdateDataSetWithValue(dataSet, "COUNT_RESULTS", typeof(int), 0);
				return;
			}

			DataTable table = dataSet.Tables[0];
			// Rows with null cells are counted too.
			int recordCount = table.Rows.Count;
			UpdateDataSetWithValue(dataSet, "COUNT_RESULTS", typeof(int), recordCount);
		}

		public static void MIN(DataSet dataSet, string selectField)
		{
			if(dataSet.Tables.Count == 0)
			{
				UpdateDataSetWithValue(dataSet, "MIN_RESULTS", typeof(int), 0);
				return;
			}

			DataTable table = dataSet.Tables[0];
			DataColumn selectColumn = table.Columns[selectField];
			if(selectColumn == null)
			{
				UpdateDataSetWithValue(dataSet, "MIN_RESULTS", typeof(int), 0);
				return;
			}

			ArrayList colList = new ArrayList();
			foreach(DataRow row in table.Rows)
			{
				if(row[selectField] != DBNull.Value)
					colList.Add(row[selectField]);
			}
			// ArrayList.Sort uses each value's own comparison. For example, 7, 3, 5 become 3, 5,
			// 7, so MIN takes index 0 (3) and MAX takes the last index (7).
			colList.Sort();
			
			if(colList.Count > 0)
			{
				// A found value keeps the source column type, but every empty or missing case
				// reports an int 0 instead.
				UpdateDataSetWithValue(dataSet, "MIN_RESULTS", selectColumn.DataType , colList[0]);
			}
			else
			{
				UpdateDataSetWithValue(dataSet, "MIN_RESULTS", typeof(int), 0);
			}
		}

		public static void MAX(DataSet dataSet, string selectField)
		{
			if(dataSet.Tables.Count == 0)
			{
				UpdateDataSetWithValue(dataSet, "MAX_RESULTS", typeof(int), 0);
				return;
			}

			DataTable table = dataSet.Tables[0];
			DataColumn selectColumn = table.Columns[selectField];
			if(selectColumn == null)
			{
				UpdateDataSetWithValue(dataSet, "MAX_RESULTS", typeof(int), 0);
				return;
			}

			ArrayList colList = new ArrayList();
			foreach(DataRow row in table.Rows)
			{
				if(row[selectField] != DBNull.Value)
					colList.Add(row[selectField]);
			}
			colList.Sort();
			if(colList.Count > 0)
			{
				UpdateDataSetWithValue(dataSet, "MAX_RESULTS", selectColumn.DataType, colList[colList.Count-1]);
			}
			else
			{
				UpdateDataSetWithValue(dataSet, "MAX_RESULTS", typeof(int), 0);
			}
		}


		private static void UpdateDataSetWithValue(DataSet dataSet, string columnName, Type type, object aggregateValue)
		{
			// Clearing removes the source table as well, so the original rows are gone after any
			// aggregate call.
			dataSet.Tables.Clear();
			DataTable table  = new DataTable();

			//add the column to the resultset
			table.Columns.Add(columnName, type);
			//add the aggregate value to the table
			table.Rows.Add(new object[]{aggregateValue});
			dataSet.Tables.Add(table);
		}

		private static bool IsNumberType(Type t)
		{
			bool isNumber = false;
			// Only these exact numeric types pass. Types such as char, string or DateTime are
			// treated as non-numeric, and AVG and SUM return 0 for them.
			if( t == typeof(double) || t == typeof(uint) || t == typeof(int) || t == typeof(ushort) || 
				t == typeof(ulong) || t == typeof(short) || t == typeof(long) || t == typeof(float) ||
				t == typeof(byte) || t == typeof(decimal) || t == typeof(sbyte) )
			{
				isNumber = true;
			}
			return isNumber;
		}
    }
}
