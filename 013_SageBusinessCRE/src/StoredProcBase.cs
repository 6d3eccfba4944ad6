/*
 * Gives the formatting classes shared access to field metadata and stored-procedure calls. The
 * connection is chosen by whether the ConnectionManager can supply an accounting connection.
 * Metadata is looked up there first, falling back to system metadata, and stored procedures run on
 * the accounting provider when present, otherwise on the system provider. Each call borrows a
 * provider connection and releases it when done.
 */
using System.Data;

using Sage.Data.AOF;
using Sage.Data.CRE;

namespace Sage.Business.CRE
{
    /// <summary>
    /// Summary description for StoredProcBase.
    /// </summary>
    internal class StoredProcBase
    {
        private ConnectionManager _connectionManager = null;
        private MetaDataLoader _loader = null;

        /// <summary>
        /// Leaves the connection manager and metadata loader null; only the other constructor sets
        /// them.
        /// </summary>
        protected StoredProcBase()
        {
        }

        internal StoredProcBase(ConnectionManager connectionManager)
        {
            _connectionManager = connectionManager;
            _loader = new MetaDataLoader();
        }

        /// <summary>
        /// Returns null when neither metadata table has the field. Example: a field missing from
        /// accounting metadata but present in system metadata resolves to the system entry.
        /// </summary>
        protected IDataField GetMetaField(string tableName, string fieldName)
        {
            IDataField dataField = null;

            IMetaDataTable metaTable = null;
            if ( _connectionManager.AccountingConnectionExists == true )
            {
                metaTable = _loader.GetMetaData(
					tableName,
					MetaDataLoader.ConnectionType.Accounting);
			
				dataField = metaTable[fieldName];
			}

			if ( dataField == null )
			{
				metaTable = _loader.GetMetaData(tableName,
					MetaDataLoader.ConnectionType.System);

				dataField = metaTable[fieldName];
			}

            return dataField;
        }

        /// <summary>
        /// Accounting is preferred; checking for it may create the accounting accessor on first
        /// use.
        /// </summary>
        private IDataAccessProvider GetActiveProvider()
        {
            if (!_connectionManager.AccountingConnectionExists)
            {
                return _connectionManager.SystemAccessor.Provider;
            }
            else
            {
                return _connectionManager.AccountingAccessor.Provider;
            }
        }

        /// <summary>
        /// Names and values are paired by index, so paramValues needs at least as many entries as
        /// paramNames.
        /// </summary>
        internal object ExecuteScalar(string spName, string[] paramNames, object[] paramValues)
        {
            IDataAccessProvider provider = GetActiveProvider();
            IDbConnection conn = provider.GetConnection();

            tsDbCommand cmd = (tsDbCommand)conn.CreateCommand();
            cmd.CommandType = System.Data.CommandType.StoredProcedure;
            cmd.CommandText = spName;

            for (int i = 0; i < paramNames.Length; ++i)
            {
                cmd.Parameters.Add(new tsDbDataParameter(paramNames[i], paramValues[i]));
            }

            object returnValue = null;
            // The connection is released whether execution succeeds or throws.
            try
            {
                returnValue = cmd.ExecuteScalar();
            }
            finally
            {
                provider.ReleaseConnection(conn);
            }

            return returnValue;
        }

        internal object ExecuteScalar(string spName)
        {
            IDataAccessProvider provider = GetActiveProvider();

            IDbConnection conn = provider.GetConnection();

            tsDbCommand cmd = (tsDbCommand)conn.CreateCommand();
            cmd.CommandType = System.Data.CommandType.StoredProcedure;
            cmd.CommandText = spName;

            object returnValue = null;
            try
            {
                returnValue = cmd.ExecuteScalar();
            }
            finally
            {
                provider.ReleaseConnection(conn);
            }

            return returnValue;
        }

        /// <summary>
        /// True only when the field is found and marked Formatted; unknown fields count as
        /// unformatted.
        /// </summary>
        protected bool IsFormatted(string tableName, string fieldName)
        {
            bool isFormatted = true;
            IDataField dataField = GetMetaField(tableName, fieldName);

            if ((dataField != null) && (dataField.Formatted == isFormatted))
            {
                return true;
            }

            return false;
        }

        internal class ParamNames
        {
            internal static readonly string TableName = "@TableName";
            internal static readonly string FieldName = "@FieldName";
            internal static readonly string Text = "@Text";
            internal static readonly string Section = "@Section";
            internal static readonly string Delay = "@Delay";
        }

        protected class FieldTypes
        {
            /// <summary>
            /// Field type value that FormatterImpl treats as a phone number.
            /// </summary>
            internal static readonly string Phone = "X_PHONE";
        }

        internal class StoredProcs
        {
            internal static readonly string FormatText = "sp_getFormattedText";
            internal static readonly string FormatTextWithSection = "sp_getFormattedTextBySection";
            internal static readonly string UnformatText = "sp_getUnformattedText";
            internal static readonly string GetSection = "sp_getSection";
            internal static readonly string GetSectionCount = "sp_getSectionCount";
            internal static readonly string DelayCacheFlush = "sp_DelayCacheFlush";
            internal static readonly string FlushCache = "sp_FlushCache";
        }
    }
}
