/*
 * Post-processes query results held in a DataSet. Distinct drops repeated rows from a set with one
 * table, and Aggregates replaces a set's content with a single computed value. Both work on
 * Tables[0]. The aggregate methods change the DataSet passed in, leaving one row in one table
 * whose column is named for the operation, such as SUM_RESULTS. ApplyDistinct instead builds a new
 * DataSet and leaves its input as it was.
 */
using System;
using System.Data;
using System.Collections;

namespace Sage.LiveCode.CodeSpace
{
	class Distinct
	{
		public static System.Data.DataSet ApplyDistinct(DataSet dataSet)
		{
			DataSet returnDataSet = dataSet;

			// Any set without exactly one table, an empty set included, is returned as it came in.
			if( dataSet.Tables.Count != 1 )
				return returnDataSet;

			// Any exception during the copy is swallowed, and the input set is returned unchanged.
			try
			{
				DataTable dataTable = dataSet.Tables[0];

				//
				// loop over the rows in the data table and build a composite
				// key for each row, using the column separator character to
				// separate the column values in the composite key string
				//
				Hashtable uniqueRows = new Hashtable();
				
				foreach(DataRow row in dataTable.Rows)
				{
					object[] items = row.ItemArray;

					String rowKey = @"";
					foreach( object item in items )
						rowKey += String.Format("{0}\u0001", item.ToString());

					//
					// if unique then add to the hashtable
					//
					if( !uniqueRows.Contains( rowKey ) )
						uniqueRows.Add( rowKey, row );
				}

				//
				// At this point the Hashtable uniqueRows contains
				// the unique rows, so create a new data
				// table and add each row in the Hashtable to it
				//
				DataTable resultTable = new DataTable(dataTable.TableName);
				// Clone copies the columns and their types without any rows.
				resultTable = dataTable.Clone();

				// Hashtable.Values has no set order, so kept rows need not come out in their input
				// order.
				foreach(object rowValue in uniqueRows.Values )
				{
					DataRow row = (DataRow) rowValue;

					resultTable.Rows.Add( row.ItemArray );
				}

				//
				// And finally, create a return dataset
				//
				DataSet rdataSet = new DataSet();
				rdataSet.Tables.Add( resultTable );
				returnDataSet = rdataSet;
			}
			catch
			{
			}

			return returnDataSet;
		}
	}

	class Aggregates
	{
		/// <summary>
		/// Averages the non-null values of fieldName as doubles. A missing table, a missing column
		/// or a non-numeric column gives 0.
		/// </summary>
		public static void AVG(DataSet dataSet, string fieldName)
		{
			if (dataSet.Tables.Count == 0)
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

			if (!IsNumberType(column.DataType))
			{
				UpdateDataSetWithValue(dataSet, "AVG_RESULTS", typeof(double), 0);
				return;
			}

			double sum = 0.0;

			if (table.Rows.Count != 0)
			{
				int count = 0;
				foreach (DataRow row in table.Rows)
				{
					if (row.IsNull(fieldName))
						continue;
					double val = (double)Convert.ChangeType(row[fieldName], typeof(double));
					sum += val;
					count++;
				}
				// This divides by the count of non-null values only when there is one, so an empty table
				// averages to 0 rather than dividing by zero. For values 2, 4 and 9 the sum is 15
				// and the average is 15 / 3 = 5.
				if (count != 0)
					sum /= count;
			}
			
			UpdateDataSetWithValue(dataSet, "AVG_RESULTS", typeof(double), sum);
		}

		/// <summary>
		/// Null values are skipped, so a table that is empty or holds only nulls sums to 0.
		/// </summary>
		public static void SUM(DataSet dataSet, string fieldName)
		{
			if (dataSet.Tables.Count == 0)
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

			if (!IsNumberType(column.DataType))
			{
				UpdateDataSetWithValue(dataSet, "SUM_RESULTS", typeof(double), 0);
				return;
			}

			double sum = 0.0;

			foreach (DataRow row in table.Rows)
			{
				if (row.IsNull(fieldName))
					continue;
				double val = (double)Convert.ChangeType(row[fieldName], typeof(double));
				sum += val;
			}

			UpdateDataSetWithValue(dataSet, "SUM_RESULTS", typeof(double), sum);
		}

		/// <summary>
		/// Counts all rows, including those with nulls.
		/// </summary>
		public static void COUNT(DataSet dataSet)
		{
			if(dataSet.Tables.Count == 0)
			{
				UpdateDataSetWithValue(dataSet, "COUNT_RESULTS", typeof(int), 0);
				return;
			}

			DataTable dataTable = dataSet.Tables[0];

			int rowCount = dataTable.Rows.Count;
			
			UpdateDataSetWithValue(dataSet, "COUNT_RESULTS", typeof(int), rowCount);

		}

		/// <summary>
		/// Unlike AVG and SUM there is no number check, so any column whose values ArrayList.Sort
		/// can compare works, such as strings or dates. The result takes the column's type, but it
		/// falls back to an int 0 when there are no values.
		/// </summary>
		public static void MIN(DataSet dataSet, string selectField)
		{

			if (dataSet.Tables.Count == 0)
			{
				UpdateDataSetWithValue(dataSet, "MIN_RESULTS", typeof(int), 0);
				return;
			}

			DataTable table = dataSet.Tables[0];

			DataColumn column = table.Columns[selectField];

			if(column == null)
			{
				UpdateDataSetWithValue(dataSet, "MIN_RESULTS", typeof(int), 0);
				return;
			}
			
			ArrayList arr = new ArrayList();

			foreach (DataRow row in table.Rows)
			{
				if (!row.IsNull(selectField))
					arr.Add(row[selectField]);
			}


			arr.Sort();

			if (arr.Count != 0)
				UpdateDataSetWithValue(dataSet, "MIN_RESULTS", column.DataType, arr[0]);
			else
				UpdateDataSetWithValue(dataSet, "MIN_RESULTS", typeof(int), 0);
		}

		/// <summary>
		/// Sorts as MIN does and takes the last element, so 3, 9 and 5 sort to 3, 5, 9 and give 9.
		/// </summary>
		public static void MAX(DataSet dataSet, string selectField)
		{
			if (dataSet.Tables.Count == 0)
			{
				UpdateDataSetWithValue(dataSet, "MAX_RESULTS", typeof(int), 0);
				return;
			}

			DataTable table = dataSet.Tables[0];

			DataColumn column = table.Columns[selectField];

			if(column == null)
			{
				UpdateDataSetWithValue(dataSet, "MAX_RESULTS", typeof(int), 0);
				return;
			}
			
			ArrayList arr = new ArrayList();

			foreach (DataRow row in table.Rows)
			{
				if (!row.IsNull(selectField))
					arr.Add(row[selectField]);
			}


			arr.Sort();

			if (arr.Count != 0)
				UpdateDataSetWithValue(dataSet, "MAX_RESULTS", column.DataType, arr[arr.Count-1]);
			else
				UpdateDataSetWithValue(dataSet, "MAX_RESULTS", typeof(int), 0);
		}

		/// <summary>
		/// Clears every table first, so the caller's DataSet ends up holding only this result
		/// table.
		/// </summary>
		static void UpdateDataSetWithValue(DataSet dataSet, string columnName, Type type, object aggregateValue)
		{
			dataSet.Tables.Clear();

			DataTable table = new DataTable();
			table.Columns.Add(columnName, type);
			table.Rows.Add( new object[] { aggregateValue } );

			dataSet.Tables.Add(table);
		}

		/// <summary>
		/// Only these eleven numeric types pass; any other type, bool and string among them, fails.
		/// </summary>
		static bool IsNumberType(Type t)
		{
			bool isNumberType = false;

			if( t == typeof(double) || 
				t == typeof(uint) ||
				t == typeof(int) ||
				t == typeof(System.UInt16) ||
				t == typeof(ulong) ||
				t == typeof(System.Int16) ||
				t == typeof(long) ||
				t == typeof(float) ||
				t == typeof(byte) ||
				t == typeof(decimal) ||
				t == typeof(sbyte) )
				isNumberType = true;

			return isNumberType;
		}
	}
}
