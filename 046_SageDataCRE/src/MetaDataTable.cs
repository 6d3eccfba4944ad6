/*
 * Serves field metadata for one table on one connection type, loading it through stored procedures
 * over a lazily created DataAccessor. The indexer caches each found field in _fieldHash and
 * remembers failed names in _badFields, so neither is queried again. GetPrimaryKeys caches the key
 * list, while GetAllFields queries on every call. Creating the connection also subscribes to the
 * provider's events: RefreshData clears every cache and raises RefreshMetaData, while TableChanged
 * clears only the field cache, and only for two section tables.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Data;
using Sage.AOF;
using Sage.Data.AOF;

namespace Sage.Data.CRE
{
	internal class MetaDataTable : MarshalByRefObject, Sage.Data.CRE.IMetaDataTable
	{
		#region Constructors

		public MetaDataTable(string tableName, MetaDataLoader.ConnectionType connectionType)
		{
			_tableName=tableName;
			_connectionType=connectionType;
		}
	
		#endregion

		#region Properties

		public IDataField this [string field]
		{
			get 
			{
				// A name that failed once keeps returning null until a provider refresh clears the
				// list.
				if(_badFields.Contains(field))
				{
					return null;
				}

				if(_fieldHash[field]==null)
				{
					// GetField either caches the field or marks it bad, so the next line yields
					// null on failure.
					GetField(field);
				}
		
				return (IDataField)_fieldHash[field];
			}
		}
		
		#endregion

		#region Methods

		/// <summary>
		/// Appends to the caller's list without clearing it; a row that fails DataField's column
		/// check throws out of here, unlike in GetField.
		/// </summary>
		public void  GetAllFields(System.Collections.ArrayList fields)
		{
			EnsureConnection();

			WorkingSet ws = new WorkingSet();
			ws.AddValue("@TableName", _tableName);
			// CT_SYSTEM maps to SYSTEM, and every other connection type maps to DATA.
			ws.AddValue("@Type", (_connectionType==MetaDataLoader.ConnectionType.CT_SYSTEM?"SYSTEM":"DATA"));
			
			DataTable table = _connection.GetDataTable("RAW_DB_COMMANDS", "Call sp_getSchemaData " + "[!string:@TableName] " + "[!string:@Type]", ws);
		
			// We have to make sure the fields are sorted correctly
			table.DefaultView.Sort="FieldId";

			foreach (DataRowView row in table.DefaultView)
			{
				DataField field=new DataField(row.Row);

				fields.Add(field); 
			}
		}

		public void GetPrimaryKeys(StringCollection keys)
		{	
			if(_primaryKeys==null)
			{
				GetPrimaryKeys();
			}
			
			// Keys are appended to the caller's collection in the order the procedure returned
			// them.
			foreach (string key in _primaryKeys)
			{
				keys.Add(key);
			}
		}

		#endregion

		#region Events

		public event RefreshMetaDataHandler RefreshMetaData;

		#endregion

		#region Implementation

		private void EnsureConnection()
		{
			if(_connection==null)
			{				
				_connection=new DataAccessor(this.GetConnection());
				_connection.Provider.RefreshData+=new RefreshDataHandler(Provider_RefreshData);
				_connection.Provider.TableChanged+=new DatabaseTableChangedHandler(Provider_TableChanged);
			}
		}

		private void GetPrimaryKeys()
		{
			if(_primaryKeys!=null)
			{
				_primaryKeys=null;
			}

			this.EnsureConnection();
		
			WorkingSet ws = new WorkingSet();
			ws.AddValue("@TableName", _tableName);
			ws.AddValue("@Type", (_connectionType==MetaDataLoader.ConnectionType.CT_SYSTEM?"SYSTEM":"DATA"));
		
			DataTable table=_connection.GetDataTable(DataAccessor.RawCommandsGroup, "Call sp_getPrimaryKeys " + "[!string:@TableName] " + "[!string:@Type]", ws);		

			if(table!=null)
			{
				_primaryKeys=new StringCollection();

				foreach (DataRow row in table.Rows)
				{
					// The key name comes from the first column; a DBNull there makes the string
					// cast throw.
					String key=(string)row[0];
					_primaryKeys.Add(key);
				}
			}
			else
			{
				throw new DataException("Invalid schema information.");
			}
		}

		private void GetField(string field)
		{
			try
			{
				this.EnsureConnection();
            
				WorkingSet ws = new WorkingSet();
				ws.AddValue("@TableName", _tableName);
				ws.AddValue("@Type", (_connectionType==MetaDataLoader.ConnectionType.CT_SYSTEM?"SYSTEM":"DATA"));
				ws.AddValue("@FieldName", field);

				DataTable table = _connection.GetDataTable("RAW_DB_COMMANDS", "Call sp_getFieldSchemaData " + "[!string:@TableName] " + "[!string:@Type] " + "[!string:@FieldName]", ws);		

				// Zero rows and several rows both count as an unknown field.
				if(table!=null && table.Rows.Count==1)
				{
					DataField dataField=new DataField(table.Rows[0]);				

					_fieldHash.Add(field, dataField);
				}
				else
				{
					_badFields.Add(field);
				}
			}
			catch 
			{
				// Any failure, including connection errors or a column mismatch, marks the field
				// bad, so the indexer returns null instead of throwing.
				_badFields.Add(field);
			}
		}

		private IConnectionInfo GetConnection()
		{
			// Falls back to the system connection for values outside the four cases.
			IConnectionInfo i=CurrentConnectionInfo.GetSystemInfo();

			switch(_connectionType)
			{
				case MetaDataLoader.ConnectionType.CT_ACCOUNTING:
					i=CurrentConnectionInfo.GetAccountingInfo();
					break;
				case MetaDataLoader.ConnectionType.CT_SYSTEM:
					i=CurrentConnectionInfo.GetSystemInfo();
					break;
				case MetaDataLoader.ConnectionType.CT_ESTIMATING_ESTIMATE:
					i=CurrentConnectionInfo.GetEstimatingEstimateInfo();
					break;
				case MetaDataLoader.ConnectionType.CT_ESTIMATING_DATABASE:
					i=CurrentConnectionInfo.GetEstimatingDatabaseInfo();
					break;
			}

			return i;
		}

		#endregion

		#region Event Handlers

		private void Provider_RefreshData(object sender)
		{
			_fieldHash.Clear();
			_badFields.Clear();		
			
			if(_primaryKeys!=null)
			{
				_primaryKeys.Clear();					
				_primaryKeys=null;
			}

			if(RefreshMetaData!=null)
			{
				RefreshMetaData(sender);
			}
		}

		private void Provider_TableChanged(object sender, string tablename)
		{
			// Only the field cache is dropped here; bad names and primary keys persist until a
			// full refresh.
			if(tablename=="CTL_TS_SECTIONS" || tablename=="FLD_TS_SECTIONS")
			{
				_fieldHash.Clear();
			}	
		}

		#endregion

		#region Members

		protected MetaDataLoader.ConnectionType _connectionType;
		protected Hashtable _fieldHash=new Hashtable();
		protected ArrayList _badFields=new ArrayList();

		protected string _tableName="";
		protected StringCollection _primaryKeys=null;
		protected DataAccessor _connection = null;

		#endregion
	}
}
