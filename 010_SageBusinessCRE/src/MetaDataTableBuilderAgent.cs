using System;
using System.Data;
using System.Collections.Specialized;
using System.Runtime.InteropServices;
using System.ComponentModel;
using Sage.AOF;
using Sage.Data.CRE;
using Sage.Diagnostics;

namespace Sage.Business.CRE
{
	/// <summary>
	/// Builds an empty DataTable whose columns take their types from a database table's metadata,
	/// and publishes it in the working set.
	/// </summary>
	public class MetaDataTableBuilderAgent : Agent
	{
		// members
		private string _workingSetDataSetNameKey = "";
		private string _workingSetDataTableNameKey = "";
		private string _workingSetSourceTableNameKey = "";
		private string _workingSetColumnsKey = "";
		private string _dataSetName = "";
		private string _dataTableName = "";
		private string _sourceTableName = "";
		private StringCollection _columns = new StringCollection();
		private MetaDataLoader _metaDataLoader = null;
		
		// construction
		public MetaDataTableBuilderAgent()
		{
		}

		//
		// overrides
		//
		protected override void OnActivate()
		{
			// get table name
			string dtName = GetDataTableName();
			// get source table name
			string sourceName = GetSourceTableName();
			// get columns
			StringCollection strColumns = GetColumns();
			
			// Names may come from working set keys, so they are checked after resolution rather
			// than when the properties are set.
			ArgumentValidator.ValidateNonEmptyString(dtName, "DataTableName", GetType().ToString());
			ArgumentValidator.ValidateNonEmptyString(sourceName, "SourceTableName", GetType().ToString());
			
			// At least one column name is required, though names unknown to the metadata are later
			// skipped, so the table can still end up with no columns.
			ArgumentValidator.ValidateMinIntegerValue(strColumns.Count, "Columns", GetType().ToString(), 1);
			
			// build the table schema
			DataTable dt = new DataTable(dtName);
			// Metadata is always read through the Estimating connection type, whatever the source
			// table.
			IMetaDataTable mdSrc = MetaDataLoader.GetMetaData(sourceName, MetaDataLoader.ConnectionType.Estimating);
			if(mdSrc != null)
			{
				foreach(string field in strColumns)
				{
					// A requested column missing from the metadata is skipped silently rather than
					// failing.
					IDataField df = mdSrc[field];
					if(df != null)
					{
						dt.Columns.Add(field, df.DataType);
					}//df != null
				}//field
			}//mdSrc != null
			
			// add table to working set
			string dsName = GetDataSetName();
			// With a data set name the table goes into that data set, created and stored first if
			// absent; otherwise the table is stored under its own name.
			if(dsName.Length > 0)
			{
				DataSet ds = null;
				if(workingSet.Contains(dsName))
					ds = (DataSet)workingSet.GetValue(dsName);
				else
				{
					ds = new DataSet(dsName);
					workingSet.AddValue(dsName, ds);
				}
				// Adding a table whose name already exists in the data set throws from
				// DataSet.Tables.Add.
				ds.Tables.Add(dt);
			}//dataset name
			else
				workingSet.AddValue(dtName, dt);
		}//OnActivate
    
		// helper for getting working set values
		private string GetDataSetName()
		{
			string dsName = this.DataSetName;
			// A non-empty key that exists in the working set overrides the static property; an
			// absent key falls back to it.
			if(WorkingSetDataSetNameKey.Length > 0 && workingSet.Contains(WorkingSetDataSetNameKey))
			{
				dsName = (string)workingSet.GetValue(WorkingSetDataSetNameKey);
			}//name set in the working set
			return dsName;
		}//GetDataSetName

		private string GetDataTableName()
		{
			string dtName = this.DataTableName;
			if(WorkingSetDataTableNameKey.Length > 0 && workingSet.Contains(WorkingSetDataTableNameKey))
			{
				dtName = (string)workingSet.GetValue(WorkingSetDataTableNameKey);
			}//name set in the working set
			return dtName;
		}//GetDataTableName

		private string GetSourceTableName()
		{
			string sourceName = this.SourceTableName;
			if(WorkingSetSourceTableNameKey.Length > 0 && workingSet.Contains(WorkingSetSourceTableNameKey))
			{
				sourceName = (string)workingSet.GetValue(WorkingSetSourceTableNameKey);
			}//name set in the working set
			return sourceName;
		}//GetSourceTableName

		private StringCollection GetColumns()
		{
			StringCollection strColumns = this.Columns;
			if(WorkingSetColumnsKey.Length > 0 && workingSet.Contains(WorkingSetColumnsKey))
			{
				// The working set value replaces the static Columns collection; the two lists are
				// never merged.
				strColumns = (StringCollection)workingSet.GetValue(WorkingSetColumnsKey);
			}//name set in the working set
			return strColumns;
		}//GetColumns

		//
		// properties
		//
		private MetaDataLoader MetaDataLoader
		{
			get 
			{
				// Created on first use, so activation pays for the loader only once per agent.
				if(_metaDataLoader == null)
					_metaDataLoader = new MetaDataLoader();
				return (_metaDataLoader);
			}
		}

		// name of working set key that has the DataSetName
		[
			Category("WorkingSet values"),
			DescriptionAttribute("Optional: the name of a working set key that contains the resulting DataSet name")
		]
		public string WorkingSetDataSetNameKey
		{
			get { return _workingSetDataSetNameKey; }
			set { _workingSetDataSetNameKey = value; }
		}

		// name of working set key that has the DataTableName
		[
		Category("WorkingSet values"),
		DescriptionAttribute("the name of a working set key that contains the resulting DataTable name")
		]
		public string WorkingSetDataTableNameKey
		{
			get { return _workingSetDataTableNameKey; }
			set { _workingSetDataTableNameKey = value; }
		}

		// name of working set key that has the SourceTableName
		[
		Category("WorkingSet values"),
		DescriptionAttribute("The name of a working set key that has the SourceTableName (the name of the table in the database)")
		]
		public string WorkingSetSourceTableNameKey
		{
			get { return _workingSetSourceTableNameKey; }
			set { _workingSetSourceTableNameKey = value; }
		}

		// name of working set key that has the column names
		[
		Category("WorkingSet values"),
		DescriptionAttribute("The name of a working set key that has a StringCollection of columns")
		]
		public string WorkingSetColumnsKey
		{
			get { return _workingSetColumnsKey; }
			set { _workingSetColumnsKey = value; }
		}
		
		// dataset name
		[
			Category("Static values"),
			DescriptionAttribute("Optional: the resulting DataSet name")
		]
		public string DataSetName
		{
			get { return _dataSetName; }
			set { _dataSetName = value; }
		}

		// DataTable name
		[
		Category("Static values"),
		DescriptionAttribute("the name of the resulting data table")
		]
		public string DataTableName
		{
			get { return _dataTableName; }
			set { _dataTableName = value; }
		}

		// the name of the table in the database
		[
		Category("Static values"),
		DescriptionAttribute("the name of the table in the database whose structure is used to create the table")
		]
		public string SourceTableName
		{
			get { return _sourceTableName; }
			set { _sourceTableName = value; }
		}

		// the columns that are to be added to the new table
		[
		Category("Static values"),
		DescriptionAttribute("a StringCollection of column names")
		]
		public StringCollection Columns
		{
			// Read-only reference, so callers fill the collection in place rather than assigning a
			// new one.
			get { return _columns; }
		}
	}//class MetaDataTableBuilderAgent

}//namespace
