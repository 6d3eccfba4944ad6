/*
 * Hands out one shared MetaDataTable per table, connection type and current connection string,
 * cached in a static Hashtable shared by all loaders. The loader that first creates a table
 * subscribes to that table's RefreshMetaData event and re-raises it to its own subscribers.
 */
using System.Collections;

namespace Sage.Data.CRE
{
	public class MetaDataLoader
	{
		#region Constructor

		public MetaDataLoader()
		{
		}
		#endregion

		#region Methods
		public IMetaDataTable GetMetaData(string tableName, ConnectionType connectionType)
		{
			// Null or empty names return null without touching the cache.
			if(tableName==null || tableName.Length==0)
			{
				return null;
			}

			return MetaData(tableName, connectionType);
		}

		#endregion

		#region Events

		public event RefreshMetaDataHandler RefreshMetaData;

		#endregion

		#region Private Methods
		private MetaDataTable MetaData(string tableName, ConnectionType connectionType)
		{
			// Aliases like Both share CT_ACCOUNTING's value, so they give the same key. A changed
			// connection string gives a new key, e.g. table Orders on two accounting databases
			// gets two instances.
			string key=tableName+connectionType.ToString()+this.GetConnectionInfo(connectionType);

			if(_instanceHash[key]==null)
			{
				MetaDataTable table=new MetaDataTable(tableName, connectionType);
				table.RefreshMetaData+=new RefreshMetaDataHandler(table_RefreshMetaData);

				_instanceHash[key]=table;
			}

			return (MetaDataTable)_instanceHash[key];
		}

		/// <summary>
		/// Values outside the four named cases leave the string empty.
		/// </summary>
		private string GetConnectionInfo(ConnectionType connectionType)
		{
			string connection="";

			switch(connectionType)
			{ 
				case ConnectionType.CT_ACCOUNTING:
					connection=CurrentConnectionInfo.GetAccountingInfo().ConnectionString;
					break;
				case ConnectionType.CT_SYSTEM:
					connection=CurrentConnectionInfo.GetSystemInfo().ConnectionString;
					break;
				case ConnectionType.CT_ESTIMATING_ESTIMATE:
					connection=CurrentConnectionInfo.GetEstimatingEstimateInfo().ConnectionString;
					break;
				case ConnectionType.CT_ESTIMATING_DATABASE:
					connection=CurrentConnectionInfo.GetEstimatingDatabaseInfo().ConnectionString;
					break;
			}

			return connection;
		}

		#endregion

		#region Event Handlers

		private void table_RefreshMetaData(object sender)
		{
			if(RefreshMetaData!=null)
			{
				RefreshMetaData(sender);
			}
		}

		#endregion

		#region Enums

		public enum ConnectionType
		{
			CT_ACCOUNTING=0, 
			CT_ESTIMATING_ESTIMATE=1, 
			CT_ESTIMATING_DATABASE=2, 
			CT_SYSTEM=3,
			/// <summary>
			/// The remaining names are aliases with the same values as the four above, e.g. Both,
			/// Source and WebServer are all 0.
			/// </summary>
			Accounting=CT_ACCOUNTING, EstimatingData=CT_ESTIMATING_ESTIMATE, EstimatingDatabase=CT_ESTIMATING_DATABASE,
			System=CT_SYSTEM, CONNECTION_TRANSACTIONAL=CT_ACCOUNTING,
			Estimating=CT_ESTIMATING_ESTIMATE, Both=CT_ACCOUNTING, Source=CT_ACCOUNTING, WebServer=CT_ACCOUNTING
		}
	
		#endregion

		#region Members

		protected static Hashtable _instanceHash=new Hashtable();
		#endregion
	}
}
