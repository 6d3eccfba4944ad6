/*
 * Builds a fixed-width text report of the edited rows of a working-set DataTable and stores it
 * back in the working set. OnActivate fetches the table, either directly or from a named DataSet,
 * and writes a heading. It then sorts the rows by RowHeadingColumns and writes one line per
 * Modified row: the heading values, then the original and current values of each entry in Columns
 * side by side. Character positions come from a hash built lazily from SourceTableName metadata
 * widths, and FillOrTruncateToPosition pads or cuts each line to those positions. The report is
 * stored under ReturnParamName only when at least one row was written.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Data;
using System.Text;
using System.ComponentModel;

using Sage.AOF;

using Sage.Business.AOF;
using Sage.Business.CRE;

using Sage.Data.AOF;
using Sage.Data.CRE;

using Sage.Diagnostics;


namespace Sage.Business.CRE
{
	public class TableChangeLogBuilderAgent : Agent
	{
		public TableChangeLogBuilderAgent()
		{}

		public TableChangeLogBuilderAgent(string instanceName)
		{
			InstanceName = instanceName;
		}

		#region Agent Overrides
		protected override void OnActivate()
		{
			DataTable dataTableToLog = GetDataTable();

			if (dataTableToLog != null)
			{
				StringBuilder log = new StringBuilder();

				WriteLogHeader(log);

				DataView sortedTable = SortTableByRowHeaderColumns(dataTableToLog);
				// Counting written rows means an unedited table leaves the working set untouched
				// instead of storing a header-only report.
				int writtenLogRows = 0;

				foreach (DataRowView rowView in sortedTable)
				{
					// Only Modified rows are logged, and each of them carries both the Original
					// and Current versions that WriteLogRow reads.
					if (rowView.Row.RowState == DataRowState.Modified)
					{
						WriteLogRow(log, rowView.Row);
						writtenLogRows++;
					}
				}

				if (writtenLogRows > 0)
				{
					workingSet.AddValue(ReturnParamName, log.ToString());
				}
			}
		}
		#endregion

		#region Agent Properties
		private string _dataSetName = "";
		public string DataSetName
		{
			get { return _dataSetName; }
			set { _dataSetName = value; }
		}

		private string _dataTableName = "";
		public string DataTableName
		{
			get { return _dataTableName; }
			set { _dataTableName = value; }
		}

		private string _sourceTableName = "";
		public string SourceTableName
		{
			get { return _sourceTableName; }
			set { _sourceTableName = value; }
		}

		private string _description = "";
		public string Description
		{
			get { return _description; }
			set { _description = value; }
		}

		private StringCollection _columns = new StringCollection();
		public StringCollection Columns
		{
			get { return _columns; }
		}

		private StringCollection _rowHeadingColumns = new StringCollection();
		public StringCollection RowHeadingColumns
		{
			get { return _rowHeadingColumns; }
		}

		private string _returnParamName = "";
		public string ReturnParamName
		{
			get { return _returnParamName; }
			set { _returnParamName = value; }
		}
		#endregion

		#region Implementation

		private DataTable GetDataTable()
		{
			DataTable dt = null;

			// Throws when DataTableName is empty; a DataSet without that table yields null, and
			// OnActivate then writes nothing.
			ArgumentValidator.ValidateNonEmptyString(DataTableName, "DataTableName", GetType().ToString());

			if (DataSetName.Length > 0)
			{
				DataSet ds = (DataSet)workingSet.GetValue(DataSetName);
				dt = ds.Tables[DataTableName];
			}
			else
				dt = (DataTable)workingSet.GetValue(DataTableName);

			return dt;
		}

		/// <summary>
		/// Created on first use and reused for every metadata lookup.
		/// </summary>
		MetaDataLoader			_metaDataLoader;
		/// <summary>
		/// Maps each column name to its starting character position; built once and never rebuilt,
		/// so Columns and RowHeadingColumns must be filled before the first position is requested.
		/// </summary>
		Hashtable				_columnIndexHash;

		private IDataField GetFieldInfo(string strColumnName)
		{
			if (_metaDataLoader == null)
				_metaDataLoader = new MetaDataLoader();

			IDataField metaDataField = null;
			// When this returns null, callers fall back to a width of 10 or to the raw column
			// name.
			IMetaDataTable metaDataTable = _metaDataLoader.GetMetaData(SourceTableName, MetaDataLoader.ConnectionType.Source);

			if (metaDataTable != null)
			{
				metaDataField = metaDataTable[strColumnName];
			}

			return metaDataField;
		}

		private DataView SortTableByRowHeaderColumns(DataTable dt)
		{
			// With RowHeadingColumns {Id, Name} the sort becomes "Id, Name ASC"; with none it
			// stays empty and the view keeps table order.
			string strSort = "";

			foreach (string strRowHeaderColumn in RowHeadingColumns)
			{
				if (strSort.Length > 0)
					strSort += ", ";

				strSort += strRowHeaderColumn;
			}
			if (strSort.Length > 0)
				strSort += " ASC";

			DataView dvSorted = new DataView(dt);
			dvSorted.Sort = strSort;
			
			return dvSorted;
		}

		private void WriteLogHeader(StringBuilder log)
		{
			// The first line reads "<Description> updated on <date> at <time>", with " by <user>"
			// added when the accounting connection reports a user id.
			log.AppendFormat("{0} updated on {1} at {2}", Description, DateTime.Now.ToShortDateString(), DateTime.Now.ToShortTimeString());

			AccountingConnectionInfo data = (AccountingConnectionInfo)CurrentConnectionInfo.GetAccountingInfo();

			if ((data != null) && (data.UserId != null) && (data.UserId.Length > 0))
			{
				log.AppendFormat(" by {0}", data.UserId);
			}
			log.Append("\n");

			string strLine = "";
			foreach (string strHeading in Columns)
			{
				// Padding to each position aligns the descriptions, and a description longer than
				// its slot is cut off by the next column's position.
				FillOrTruncateToPosition(ref strLine, GetColumnPosition(strHeading));
				strLine += GetColumnDescription(strHeading);
			}
			// add new line to header
			log.Append(strLine + "\n");

			// strLine is reused without clearing; the first laid-out column sits at position 0, so
			// the first call truncates the previous line away.
			foreach (string strHeading in RowHeadingColumns)
			{
				FillOrTruncateToPosition(ref strLine, GetColumnPosition(strHeading));
				strLine += GetColumnDescription(strHeading);
			}

			foreach (string strHeading in Columns)
			{
				// Each data column has two slots: OLD at its start and NEW one field width plus a
				// space further right.
				FillOrTruncateToPosition(ref strLine, GetColumnPosition(strHeading, LogSubColumn.Left));
				strLine += "OLD";
				FillOrTruncateToPosition(ref strLine, GetColumnPosition(strHeading, LogSubColumn.Right));
				strLine += "NEW";
			}
			// add new line to sub-header
			log.Append(strLine + "\n");
		}

		private void WriteLogRow(StringBuilder log, DataRow row)
		{
			string strLine = "";

			// write the row headings:
			foreach (string strHeading in RowHeadingColumns)
			{
				FillOrTruncateToPosition(ref strLine, GetColumnPosition(strHeading));
				strLine += GetRowValue(row, strHeading, DataRowVersion.Current);
			}

			// for each column, add the old and the new value side by side
			foreach (string strColumn in Columns)
			{
				FillOrTruncateToPosition(ref strLine, GetColumnPosition(strColumn, LogSubColumn.Left));
				// Original holds the value before the edit and Current the edited value, so a
				// changed cell shows old then new.
				strLine += GetRowValue(row, strColumn, DataRowVersion.Original);

				FillOrTruncateToPosition(ref strLine, GetColumnPosition(strColumn, LogSubColumn.Right));
				strLine += GetRowValue(row, strColumn, DataRowVersion.Current);
			}

			// add the new line to the row log
			log.Append(strLine + "\n");
		}

		/// <summary>
		/// Reads the requested version when the row has it, otherwise the default version. Integer,
		/// double and right-justified alpha fields are left-padded to their field length so they
		/// line up on the right; a signed Int32 with FieldLength 4 gives width 5, so 42 becomes "
		/// 42".
		/// </summary>
		private string GetRowValue(DataRow row, string strColumn, DataRowVersion dataVersion)
		{
			string rowValue = row[strColumn].ToString();

			if (row.HasVersion(dataVersion))
				rowValue = row[strColumn, dataVersion].ToString();

			IDataField metaDataField = GetFieldInfo(strColumn);

			if (metaDataField != null)
			{
				if (metaDataField.AlphaRightJustify ||
					metaDataField.DataType == typeof ( System.UInt16 )  ||
					metaDataField.DataType == typeof ( System.UInt32 )  ||
					metaDataField.DataType == typeof ( System.Int16 )   ||
					metaDataField.DataType == typeof ( System.Int32 )   ||
					metaDataField.DataType == typeof ( System.Byte )	||
					metaDataField.DataType == typeof ( System.SByte )	||
					metaDataField.DataType == typeof ( System.Double ))
				{
					rowValue = rowValue.PadLeft ( GetFieldLength ( strColumn ), ' ' );
				}
			}


			return rowValue;
		}

		/// <summary>
		/// Chooses the old-value slot (Left, the column start) or the new-value slot (Right) of a
		/// data column.
		/// </summary>
		private enum LogSubColumn
		{
			Left,
			Right
		}

		private int GetColumnPosition(string strColumnId)
		{
			return GetColumnPosition(strColumnId, TableChangeLogBuilderAgent.LogSubColumn.Left);
		}

		/// <summary>
		/// Get the column position of the column based on the widths of the fields specified in the meta data.
		/// </summary>
		/// <param name="strColumn"></param>
		/// <param name="subColumn"></param>
		/// <returns></returns>
		private int GetColumnPosition(string strColumn, LogSubColumn subColumn)
		{
			if (_columnIndexHash == null)
			{
				BuildColIndexHash();
			}

			int pos = 0;

			// Columns missing from the hash are placed at 0.
			if (_columnIndexHash.Contains(strColumn))
			{
				pos = (int)_columnIndexHash[strColumn];
			}

			if (subColumn == LogSubColumn.Right)
			{
				// Example: a column at 22 with field length 8 puts its Right slot at 31.
				pos += GetFieldLength(strColumn) + 1;
			}
			return pos;
		}

		private string GetColumnDescription(string strColumn)
		{
			string strDesc = strColumn;

			IDataField metaDataField = GetFieldInfo(strColumn);

			if (metaDataField != null)
			{
				// When metadata exists, its description replaces the column name as the heading
				// text.
				strDesc = metaDataField.ColumnDescription;
			}
			return strDesc;
		}

		/// <summary>
		/// Lays columns out left to right: each row heading takes its ColumnSize (10 without
		/// metadata) plus one space, and each data column takes twice its field length plus two. A
		/// size-6 heading then two length-8 columns start at 0, 7 and 25. A name listed twice makes
		/// Hashtable.Add throw.
		/// </summary>
		private void BuildColIndexHash()
		{
			if (_columnIndexHash == null)
			{
				int index = 0;

				_columnIndexHash = new Hashtable();

				foreach (string sColumnDesc in RowHeadingColumns)
				{
					_columnIndexHash.Add(sColumnDesc, index);

					int fieldLength = 10;
					IDataField info = GetFieldInfo(sColumnDesc);

					if (info != null)
					{
						// Row headings use ColumnSize directly, not the type-based length that
						// data columns get.
						fieldLength = info.ColumnSize;
					}
					index += fieldLength + 1;
				}

				foreach (string sColumn in Columns)
				{
					_columnIndexHash.Add(sColumn, index);

					int fieldLength = 10;
					IDataField info = GetFieldInfo(sColumn);

					if (info != null)
					{
						fieldLength = GetFieldLength(info);
					}

					index += ((2*fieldLength) + 2);
				}
			}
		}

		private int GetFieldLength(string strColumn)
		{
			int fieldLength = 10;
			IDataField info = GetFieldInfo(strColumn);

			if (info != null)
			{
				fieldLength = GetFieldLength(info);
			}
			return fieldLength;
		}

		/// <summary>
		/// Caches widths per metadata field object, so each field's type checks run only once.
		/// </summary>
		Hashtable	_fieldLengthHash = new Hashtable();

		private int GetFieldLength(IDataField field)
		{
			if (_fieldLengthHash.Contains(field))
			{
				return (int)_fieldLengthHash[field];
			}
			else
			{
				// Strings use ColumnSize; integers use FieldLength plus 1 when signed; doubles use
				// FieldLength plus 1, plus another 1 when signed; booleans use 5; X_DATE uses 10
				// and X_TIME 8. Any other type or date field type gets 0.
				int length = 0;
				if (field.DataType.Equals(typeof(System.String)))
				{
					length = field.ColumnSize;
				}
				else if ((field.DataType == typeof ( System.UInt16 )) ||
					(field.DataType == typeof ( System.UInt32 )) ||
					(field.DataType == typeof ( System.Int16 )) ||
					(field.DataType == typeof ( System.Int32 )) ||
					(field.DataType == typeof ( System.Byte )) ||
					(field.DataType == typeof ( System.SByte )))
				{
					length = field.FieldLength;
					if (field.NumericSigned)
						length += 1;
				}
				else if (field.DataType == typeof ( System.Double ))
				{
					length = field.FieldLength + 1;
					if (field.NumericSigned)
						length += 1;
				}
				else if (field.DataType == typeof(System.Boolean))
				{
					length = 5;
				}
				else if (field.DataType == typeof(System.DateTime))
				{
					if (field.FieldType.Equals("X_DATE"))
						length = 10;
					if (field.FieldType.Equals("X_TIME"))
						length = 8;
				}
				_fieldLengthHash.Add(field, length);
				return length;
			}
		}

		/// <summary>
		/// Makes strLine exactly columnPosition long so the next value starts there: "ABC" becomes
		/// "ABC  " at position 5 and "AB" at position 2.
		/// </summary>
		private static void FillOrTruncateToPosition(ref string strLine, int columnPosition)
		{
			if (columnPosition > strLine.Length)
				strLine = strLine.PadRight(columnPosition, ' ');
			else if (columnPosition < strLine.Length)
				strLine = strLine.Substring(0, columnPosition);
		}
		#endregion
	}
}
