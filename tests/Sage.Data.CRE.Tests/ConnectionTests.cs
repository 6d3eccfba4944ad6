/*
 * Tests connection strings and the connection pool. The first two tests show how paths,
 * credentials and flags are written into a connection string and how one is parsed back. The third
 * sets the static current connection infos, listens to their change event, and checks the pool's
 * rules: an idle connection is reused, a busy one is not, and removal closes idle connections.
 * Each kind of connection is then queried on a data folder.
 */
using System;
using System.Collections;
using System.Data;
using NUnit.Framework;

namespace Sage.Data.CRE
{
	/// <summary>
	/// Connection strings of the connection infos, and the current connection per kind opened
	/// through the connection pool on a data folder.
	/// </summary>
	[TestFixture]
	public class ConnectionTests
	{
		[Test]
		public void ConnectionStringsCarryProviderEscapedPathCredentialsAndFlags()
		{
			AccountingConnectionInfo accounting = new AccountingConnectionInfo("/data/a;b=c", "ann", "pw");
			accounting.SetFlag(ConnectionFlags.Pool, false);
			accounting.SetFlag(ConnectionFlags.UseRecordLevelSecurity, true);
			// In the path, ';' becomes <semi-colon> and '=' becomes <equal>, then come the
			// credentials and flags. For example, /data/a;b=c becomes
			// /data/a<semi-colon>b<equal>c.
			Assert.AreEqual("provider=Accounting Data;dbq=/data/a<semi-colon>b<equal>c;uid=ann;pwd=pw;Pool=False;rls=true;", accounting.ConnectionString);
			Assert.AreEqual("provider=System;dbq=local;", new SystemConnectionInfo().ConnectionString);
			// This info writes no provider key.
			Assert.AreEqual("dbq=/data/sm;", new SMConnectionInfo("/data/sm").ConnectionString);
		}

		[Test]
		public void ConnectionStringValuesKeepTheirEqualsSignsAndTheDatabaseKeyIsUnescapedInAnyCase()
		{
			// "DBQ" is in capitals here, and Database still unescapes it back to /data/a;b=c.
			tsDbConnectionString parsed = new tsDbConnectionString("provider=Accounting Data;DBQ=/data/a<semi-colon>b<equal>c;uid=ann;pwd=p=w");
			Assert.AreEqual("/data/a;b=c", parsed.Database);
			// A value is split only at its first '=', so the password "p=w" survives.
			Assert.AreEqual("p=w", parsed[tsDbConnectionString.PWD]);
		}

		/// <summary>
		/// Leaves the connection open: the caller still owns it.
		/// </summary>
		private static object Scalar(IDbConnection connection, string select)
		{
			IDbCommand command = connection.CreateCommand();
			command.CommandText = select;
			return command.ExecuteScalar();
		}

		[Test]
		public void CurrentInfosOpenPooledConnectionsOnTheirFolders()
		{
			string root = TestDataFolder.Make();
			// The initial value differs from the accounting type, so the assert further down only
			// passes if the event fired.
			ConnectionInfoType changed = ConnectionInfoType.SMConnectionInfo;
			CurrentConnectionInfoChangedHandler handler = delegate(object sender, CurrentConnectionInfoChangedEventArgs args) { changed = args.ConnectionInfoType; };
			CurrentConnectionInfo.CurrentConnectionInfoChanged += handler;
			ConnectionPool pool = new ConnectionPool();
			try
			{
				CurrentConnectionInfo.SetAccountingInfo(new AccountingConnectionInfo(root));
				Assert.AreEqual(ConnectionInfoType.CREAccountingConnectionInfo, changed);
				DictionaryEntry[] flags = { new DictionaryEntry(ConnectionFlags.DoCompatibilityCheck, true) };
				// Flags passed in are added to the string, here as do_compatibility_check=true.
				Assert.AreEqual("provider=Accounting Data;dbq=" + root + ";do_compatibility_check=true;", CurrentConnectionInfo.GetAccountingInfo(flags).ConnectionString);

				string accounting = CurrentConnectionInfo.GetAccountingInfo().ConnectionString;
				IDbConnection first = pool.GetConnection(accounting);
				Assert.AreEqual("Acme Builders", Scalar(first, "SELECT CMPNAME FROM CTL_TS_COMPANY_INFORMATION"));
				pool.ReleaseConnection(first);
				IDbConnection again = pool.GetConnection(accounting);
				// A released connection is handed out again for the same string.
				Assert.AreSame(first, again, "an idle pooled connection is handed out again");
				IDbConnection other = pool.GetConnection(accounting);
				Assert.AreNotSame(again, other, "one in use is not");
				// This one is closed directly and never returned to the pool.
				other.Close();
				pool.ReleaseConnection(again);
				pool.RemoveConnections(accounting);
				// RemoveConnections closes the idle pooled connection it still holds.
				Assert.AreEqual(ConnectionState.Closed, again.State);

				CurrentConnectionInfo.SetEstimatingDatabaseInfo(new EstimatingDatabaseConnectionInfo(root));
				IDbConnection estimating = pool.GetConnection(CurrentConnectionInfo.GetEstimatingDatabaseInfo().ConnectionString);
				Assert.AreEqual(3, Scalar(estimating, "SELECT COUNT(*) FROM " + TestDataFolder.CostCodes));
				IDbConnection system = pool.GetConnection(CurrentConnectionInfo.GetSystemInfo().ConnectionString);
				Assert.AreEqual("Job Cost", Scalar(system, "SELECT APPL_NAME FROM APL_TS_APPLICATIONS WHERE APPL_ABBR = 'JC'"));
				estimating.Close();
				system.Close();
			}
			finally
			{
				// The event is static, so the handler must be removed or it stays attached for
				// later tests.
				CurrentConnectionInfo.CurrentConnectionInfoChanged -= handler;
				TestDataFolder.Remove(root);
			}
		}
	}
}
