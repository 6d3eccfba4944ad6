/*
 * Computes AVG, SUM, COUNT, MIN or MAX over the first table of a DataSet and writes the answer
 * back into that same DataSet. The old tables are replaced by one table with one row and one
 * column, named after the aggregate, such as SUM_RESULTS. The caller must read the result from the
 * DataSet after the call. A missing table, a missing column, a non-numeric column for AVG and SUM,
 * or no usable values gives a single 0 instead of an exception.
 */
using System;
using System.Data;
using System.Collections;

namespace Sage.LiveCode.CodeSpace
{
    internal class Aggregates
	{
		public static void AVG(DataSet dataSet, string fieldName)
		{
			if (dataSet.Tables.Count == 0)
			{
				UpdateDataSetWithValue(dataSet, "AVG_RESULTS", typeof(double), 0);
				return;
			}

			DataTable dataTable = dataSet.Tables[0];
            DataColumn column = dataTable.Columns[fieldName];
			if(column == null)
			{
                UpdateDataSetWithValue(dataSet, "AVG_RESULTS", typeof(double), 0);
                return;
			}
			// Only the exact types that IsNumberType lists are averaged, so any other column type,
			// even one whose text would convert, yields 0.
			if(!IsNumberType(column.DataType))
			{
                UpdateDataSetWithValue(dataSet, "AVG_RESULTS", typeof(double), 0);
                return;
			}

			// sum first collects the total and then holds the mean, so an empty table or an
			// all-null column leaves it at 0.
			double sum = 0.0;
            if (dataTable.Rows.Count != 0)
            {
                int count = 0;
                foreach (DataRow row in dataTable.Rows)
                {
                    // DBNull cannot be converted to double, so null values are skipped.
                    if (row.IsNull(fieldName))
                        continue;
                    // Convert.ChangeType widens any of the accepted numeric types to double before
                    // adding it.
                    double d = (double)Convert.ChangeType(row[fieldName], typeof(double));
                    sum += d;
                    count++;
                }
                // The mean divides by the rows that hold a value. For values 2, 4 and 9 it is 15 / 3 =
                // 5.
                if (count != 0)
                    sum = sum / count;
            }
			UpdateDataSetWithValue(dataSet, "AVG_RESULTS", typeof(double), sum);
		}

		public static void SUM(DataSet dataSet, string fieldName)
		{
 			if(dataSet.Tables.Count == 0)
			{
				UpdateDataSetWithValue(dataSet, "SUM_RESULTS", typeof(double), 0);
				return;
			}

			DataTable dataTable = dataSet.Tables[0];
			DataColumn column = dataTable.Columns[fieldName];
			if(column == null)
			{
				UpdateDataSetWithValue(dataSet, "SUM_RESULTS", typeof(double), 0);
				return;
			}
			if(!IsNumberType(column.DataType))
			{
				UpdateDataSetWithValue(dataSet, "SUM_RESULTS", typeof(double), 0);
				return;
			}

			double sum = 0.0;
			// Null cells add nothing, so values 2, null and 5 give 7.
			foreach(DataRow row in dataTable.Rows)
			{
				if(row.IsNull(fieldName))
					continue;
				double d = (double)Convert.ChangeType(row[fieldName], typeof(double));
				sum +=d;
			}
			UpdateDataSetWithValue(dataSet, "SUM_RESULTS", typeof(double), sum);
		}

		public static void COUNT(DataSet dataSet)
		{
			if(dataSet.Tables.Count == 0)
			{
				UpdateDataSetWithValue(dataSet, "COUNT_RESULTS", typeof(int), 0);
				return;
			}

			DataTable dataTable = dataSet.Tables[0];
			// Every row is counted, including rows whose cells are all null.
			int count = dataTable.Rows.Count;
			UpdateDataSetWithValue(dataSet, "COUNT_RESULTS", typeof(int), count);
		}

		public static void MIN(DataSet dataSet, string selectField)
		{
			if(dataSet.Tables.Count == 0)
			{
				// Fallback results use an int column, while a found minimum keeps the source
				// column's own type.
				UpdateDataSetWithValue(dataSet, "MIN_RESULTS", typeof(int), 0);
				return;
			}
			DataTable dataTable = dataSet.Tables[0];
			DataColumn column = dataTable.Columns[selectField];
			if(column == null)
			{
				UpdateDataSetWithValue(dataSet, "MIN_RESULTS", typeof(int), 0);
				return;
			}
			ArrayList arraylist = new ArrayList();
			foreach(DataRow row in dataTable.Rows)
			{
				if(!row.IsNull(selectField))
					arraylist.Add(row[selectField]);
			}
			// ArrayList.Sort uses each element's IComparable, so the column values must be
			// mutually comparable. Null values are left out, as DBNull cannot be compared.
			arraylist.Sort();
			if(arraylist.Count > 0)
			{
				// After an ascending sort the first element is the smallest, so values 7, 3 and 9
				// give 3.
				UpdateDataSetWithValue(dataSet, "MIN_RESULTS", column.DataType, arraylist[0]);
				return;
			}
			UpdateDataSetWithValue(dataSet, "MIN_RESULTS", typeof(int), 0);
			return;
		}

		public static void MAX(DataSet dataSet, string selectField)
		{
			if(dataSet.Tables.Count == 0)
			{
				UpdateDataSetWithValue(dataSet, "MAX_RESULTS", typeof(int), 0);
				return;
			}
			DataTable dataTable = dataSet.Tables[0];
			DataColumn column = dataTable.Columns[selectField];
			if(column == null)
			{
				UpdateDataSetWithValue(dataSet, "MAX_RESULTS", typeof(int), 0);
				return;
			}
			ArrayList arraylist = new ArrayList();
			foreach(DataRow row in dataTable.Rows)
			{
				if(!row.IsNull(selectField))
					arraylist.Add(row[selectField]);
			}
			// The same comparability rule as MIN applies, and the last element after sorting is
			// the largest.
			arraylist.Sort();
			if(arraylist.Count > 0)
			{
				UpdateDataSetWithValue(dataSet, "MAX_RESULTS", column.DataType, arraylist[arraylist.Count -1]);
				return;
			}
			UpdateDataSetWithValue(dataSet, "MAX_RESULTS", typeof(int), 0);
			return;
		}

		private static void UpdateDataSetWithValue(DataSet dataSet, string columnName, Type type, object aggregateValue)
		{
			// Clearing first removes the source data, so a second aggregate on the same DataSet
			// would see only the previous result table.
			dataSet.Tables.Clear();
			DataTable dataTable = new DataTable();
			dataTable.Columns.Add(columnName, type);
			// The result table always has exactly one row, which holds the aggregate value.
			dataTable.Rows.Add(new object[] { aggregateValue });

			dataSet.Tables.Add(dataTable);
		}

		/// <summary>
		/// Matches exact types only, so char, bool and string columns are not treated as numbers.
		/// </summary>
		private static bool IsNumberType(Type t)
		{
			bool isnumber = false ;
			if(t == typeof(double)
                || t == typeof(decimal)
                || t == typeof(uint)
                || t == typeof(int)
                || t == typeof(ushort)
                || t == typeof(ulong)
                || t == typeof(short)
                || t == typeof(long)
                || t == typeof(float)
                || t == typeof(byte)
                || t == typeof(sbyte)
				)
			{
				isnumber = true;
			}
			return isnumber;
		}
    }
}
