/*
 * Removes duplicate rows from a single-table DataSet, keeping the first row seen for each set of
 * values. A DataSet with any other table count, or one that makes the process throw, comes back as
 * the same object.
 */
using System;
using System.Data;
using System.Collections;

#pragma warning disable 1591

namespace Sage.LiveCode.CodeSpace
{
    internal class Distinct
    {
        public static DataSet ApplyDistinct(DataSet dataSet)
        {
            DataSet resultSet = dataSet;
            if (dataSet.Tables.Count != 1)
            {
                return dataSet;
            }
            try
            {
                DataTable table = dataSet.Tables[0];
                Hashtable hashtable = new Hashtable();
                foreach(DataRow row in table.Rows)
                {
                    object[] items = row.ItemArray;
                    string concatItems = "";
                    foreach(object item in items)
                    {
                        // Rows are compared by the text of their values joined with a separator,
                        // so 1 and "1" in the same column count as equal.
                        concatItems	+= string.Format("{0}\x0001", item.ToString());
                    }
                    if (!hashtable.Contains(concatItems))
                    {
                        hashtable.Add(concatItems, row);
                    }
                }
                DataTable newTable = new DataTable(table.TableName);
                // Clone copies the schema without rows.
                newTable = table.Clone();
                // Hashtable.Values has no defined order, so kept rows may not follow input order.
                foreach(DataRow newRow in hashtable.Values)
                {
                    newTable.Rows.Add(newRow.ItemArray);
                }
                DataSet newDataSet = new DataSet();
                newDataSet.Tables.Add(newTable);
                resultSet = newDataSet;
            }
            catch
            {
            }
            return resultSet;
        }
    }
}
