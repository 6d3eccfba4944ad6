using System;
using System.Data;

namespace Sage.Data.CRE.Transactional
{
	/// <summary>
	/// Field schema over a DataTable whose field numbers are the column ordinals, so number and
	/// ordinal are the same.
	/// </summary>
	internal sealed class DataTableFieldSchema : IDataFieldSchema
	{
		private DataTable _table = null;

		/// <summary>
		/// Constructs a DataTableFieldSchema using a DataTable as the
		/// data source.
		/// </summary>
		public DataTableFieldSchema(DataTable table)
		{
			_table = table;
		}
		#region IDataFieldSchema Members
		/// <summary>
		/// Number of columns in the table.
		/// </summary>
		public int FieldCount
		{
			get
			{
				return _table.Columns.Count;
			}
		}

		/// <summary>
		/// Maps from ordinal to column number. In the case of a table, these
		/// are the same.
		/// </summary>
		public int GetFieldNumByOrdinal(int ord)
		{
			// The column index and its Ordinal are equal, so this returns ord itself; an
			// out-of-range ord throws.
			return _table.Columns[ord].Ordinal;
		}

		/// <summary>
		/// Gets the name of a field's type.
		/// </summary>
		public string GetFieldTypeName(int num)
		{
			return _table.Columns[num].DataType.Name;
		}

		/// <summary>
		/// Determines whether a column name is in the table.
		/// </summary>
		public bool IsValidFieldName(string name)
		{
			// The DataColumnCollection name lookup returns null, not an exception, for an unknown
			// name.
			DataColumn col = _table.Columns[name];
			if (col == null) return false;
			return true;
		}

		/// <summary>
		/// Gets the ordinal for the column with the given
		/// name.
		/// </summary>
		public int GetFieldNum(string name)
		{
			DataColumn col = _table.Columns[name];
			if (col != null) return col.Ordinal;
			// Unknown names throw here, unlike IsValidFieldName, which only returns false.
			throw new IndexOutOfRangeException(string.Format("Field name {0} is not in this schema.", name));
		}

		/// <summary>
		/// Gets the name of the ordinal.
		/// </summary>
		public string GetFieldName(int num)
		{
			return _table.Columns[num].ColumnName;
		}

		/// <summary>
		/// Does nothing, gets the name as for GetFieldName
		/// </summary>
		public string GetFieldDescription(int num)
		{
			return _table.Columns[num].ColumnName;
		}

		/// <summary>
		/// Gets the Type of the column with the given ordinal.
		/// </summary>
		public Type GetFieldType(int num)
		{
			return _table.Columns[num].DataType;
		}

		#endregion
	}
}
