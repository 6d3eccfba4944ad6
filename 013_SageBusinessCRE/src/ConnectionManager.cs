/*
 * Lazily builds and caches one data accessor for the accounting connection and one for the system
 * connection. When each accessor is created, its connection string is recorded, so callers can
 * later detect a changed connection with ConnectionChanged and drop the old accessor with
 * ResetAccessor. Accounting connection info comes from the constructor when given; otherwise it is
 * read from the process-wide CurrentConnectionInfo when the accessor is first requested. Each
 * created accounting accessor has its provider's refresh notifications forwarded to subscribers of
 * AccountingDataRefreshed.
 */
using Sage.Configuration;
using Sage.Data.AOF;
using Sage.Data.CRE;

namespace Sage.Business.CRE
{
    /// <summary>
    /// Connection Manager for the Formatting Service.  Handles both the system and
    /// accounting connections and provides DataAccessors for both connections.
    /// </summary>
    internal sealed class ConnectionManager
    {
        /// <summary>
        /// Both accessors stay null until the matching property first needs them, and become null
        /// again after ResetAccessor.
        /// </summary>
        private DataAccessor _acctAccessor = null;
        private DataAccessor _sysAccessor = null;

        /// <summary>
        /// Connection strings captured when each accessor was built; ConnectionChanged compares
        /// incoming strings against these.
        /// </summary>
        private string       _acctString = null;
        private string       _sysString = null;

        /// <summary>
        /// Explicit accounting connection info; when null, GetAccountingConnection falls back to
        /// the current global accounting info.
        /// </summary>
        private AccountingConnectionInfo _acctConnection = null;

        /// <summary>
        /// Leaves _acctConnection null, so accounting info is taken from CurrentConnectionInfo, for
        /// example as set by SetupWorkingSetForNUnit.
        /// </summary>
        internal ConnectionManager()
        {
        }

        internal ConnectionManager 
            (
            string accountingDataPath, 
            string userId, 
            string password
            ) 
        {
            _acctConnection = SetAccountingConnectionInfoPath
                (
                accountingDataPath, 
                userId, 
                password
                );
        }

        internal ConnectionManager
            (
            AccountingConnectionInfo connectionInfo
            )
        {
            _acctConnection = connectionInfo;
        }

        /// <summary>
        /// Used for all instances of a unit test.
        /// </summary>
        internal static void SetupWorkingSetForNUnit()
        {
            // Installs test-path accounting info with empty credentials globally, so managers
            // built without explicit info pick it up through GetAccountingConnection.
            CurrentConnectionInfo.SetAccountingInfo
                (
                SetAccountingConnectionInfoPath(NUnitTestPath, "", "")
                );
        }

        private static AccountingConnectionInfo SetAccountingConnectionInfoPath 
            (
            string dataPath, 
            string userId, 
            string password
            )
        {
            AccountingConnectionInfo connection = new AccountingConnectionInfo
                (
                dataPath, userId, password
                );

            // The license list is applied before the info is returned, so every connection built
            // here carries the same module list.
            string[] licensedModules = new string[]
                {
                    "YOUR-LICENSE-MODULE-ID"
                };

            connection.ApplyLicenses(licensedModules);
            return connection;
        }

        internal DataAccessor AccountingAccessor
        {
            get
            {
				if ( _acctAccessor == null )
				{
					// A failed creation leaves _acctAccessor null, so the property returns null
					// and the next read tries to create it again.
					if ( CreateAccessor( ConnectionInfoType.Accounting ) == true )
					{
						// A connection is taken only to read its connection string and is released
						// straight away.
						System.Data.IDbConnection conn = null;
						conn = _acctAccessor.Provider.GetConnection();
						_acctString = conn.ConnectionString;
						_acctAccessor.Provider.ReleaseConnection(conn);

						// Subscribed once for each accessor created; the handler re-raises the
						// notification as AccountingDataRefreshed.
						_acctAccessor.Provider.RefreshData += 
							new RefreshDataHandler(
							AccountingProvider_RefreshData);
					}
				}

                return _acctAccessor;
            }
        }

        internal bool AccountingConnectionExists
        {
            get
            {
                // Reading AccountingAccessor may create the accessor as a side effect.
                return AccountingAccessor != null;
            }
        }

        internal DataAccessor SystemAccessor
        {
            get
            {
                if (_sysAccessor == null)
                {
                    // System creation always reports success in CreateAccessor, so its return
                    // value is not checked here.
                    CreateAccessor(ConnectionInfoType.System);

                    System.Data.IDbConnection conn = null;

                    conn = _sysAccessor.Provider.GetConnection();
                    _sysString = conn.ConnectionString;
                    _sysAccessor.Provider.ReleaseConnection(conn);
                }

                return _sysAccessor;
            }
        }

        /// <summary>
        /// Example: after the accounting accessor was built with string "A",
        /// ConnectionChanged(Accounting, "B") is true, while a System query compares against the
        /// system string instead. Before an accessor exists, its stored string is null, so any
        /// non-null string reports a change.
        /// </summary>
        internal bool ConnectionChanged(ConnectionInfoType connInfoType, string connString)
        {
            return
                ((connInfoType == ConnectionInfoType.Accounting) &&
                 (connString != _acctString))
                ||
                ((connInfoType == ConnectionInfoType.System) &&
                 (connString != _sysString));
        }

        /// <summary>
        /// Only the cached accessor is cleared; the next property read builds a new one and records
        /// its connection string again.
        /// </summary>
        internal void ResetAccessor(ConnectionInfoType connInfoType)
        {
            if (connInfoType == ConnectionInfoType.Accounting)
            {
                _acctAccessor = null;
            } 
            else if (connInfoType == ConnectionInfoType.System) 
            {
                _sysAccessor = null;
            }
        }

        /// <summary>
        /// Returns false only when no accounting connection info is available; system creation
        /// always reports true.
        /// </summary>
        private bool CreateAccessor(ConnectionInfoType connInfoType)
        {
            bool returnValue = true;

            if (connInfoType == ConnectionInfoType.Accounting)
            {
                IConnectionInfo connection = GetAccountingConnection();
                if ( connection != null )
                {
                    _acctAccessor = new DataAccessor(connection);
                }
                else
                {
                    returnValue = false;
                }
            }
            else if (connInfoType == ConnectionInfoType.System)
            {
                IConnectionInfo connection = CurrentConnectionInfo.GetSystemInfo();
                _sysAccessor = new DataAccessor(connection);
            }

            return returnValue;
        }

        private IConnectionInfo GetAccountingConnection()
        {
            IConnectionInfo conn = (IConnectionInfo)_acctConnection;

            if (conn == null)
            {
                conn = CurrentConnectionInfo.GetAccountingInfo();
            }

            return conn;
        }

        private static readonly string NUnitTestPath = "tsPath://TestData/Construction";

        // Event raised when the accounting provider refreshes its data.

        internal event DataRefreshedHandler AccountingDataRefreshed;

        /// <summary>
        /// Re-raised with this manager as the sender and null event data.
        /// </summary>
        private void AccountingProvider_RefreshData(object sender)
        {
            if (AccountingDataRefreshed != null)
            {
                AccountingDataRefreshed(this, null);
            }
        }
    }


}
