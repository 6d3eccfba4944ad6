using System.Collections;
using NUnit.Framework;

namespace Sage.Data.CRE
{
	/// <summary>
	/// Connection strings of the connection infos and the current connection per kind.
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
			Assert.AreEqual("provider=Accounting Data;dbq=/data/a<semi-colon>b<equal>c;uid=ann;pwd=pw;Pool=False;rls=true;", accounting.ConnectionString);
			Assert.AreEqual("provider=System;dbq=local;", new SystemConnectionInfo().ConnectionString);
			Assert.AreEqual("dbq=/data/sm;", new SMConnectionInfo("/data/sm").ConnectionString);
		}

		[Test]
		public void CurrentInfoIsStoredOnceAndHandedOutAsClones()
		{
			ConnectionInfoType changed = ConnectionInfoType.SMConnectionInfo;
			CurrentConnectionInfoChangedHandler handler = delegate(object sender, CurrentConnectionInfoChangedEventArgs args) { changed = args.ConnectionInfoType; };
			CurrentConnectionInfo.CurrentConnectionInfoChanged += handler;
			try
			{
				CurrentConnectionInfo.SetAccountingInfo(new AccountingConnectionInfo("/data/co"));
			}
			finally
			{
				CurrentConnectionInfo.CurrentConnectionInfoChanged -= handler;
			}

			Assert.AreEqual(ConnectionInfoType.CREAccountingConnectionInfo, changed);
			DictionaryEntry[] flags = { new DictionaryEntry(ConnectionFlags.DoCompatibilityCheck, true) };
			Assert.AreEqual("provider=Accounting Data;dbq=/data/co;do_compatibility_check=true;", CurrentConnectionInfo.GetAccountingInfo(flags).ConnectionString);
			Assert.AreEqual("provider=Accounting Data;dbq=/data/co;", CurrentConnectionInfo.GetAccountingInfo().ConnectionString);
			Assert.AreEqual("provider=System;dbq=local;", CurrentConnectionInfo.GetSystemInfo().ConnectionString);
		}
	}
}
