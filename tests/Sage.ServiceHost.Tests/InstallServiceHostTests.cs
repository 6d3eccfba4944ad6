/*
 * Exercises the service-host installer against the machine registry. Each install writes the mode
 * and enterprise system folder under the General key, runs AfterCommit, and the test reads back
 * what was recorded under the ServiceHost key and what ConfigureServiceHost reports. SetUp records
 * whether the General key already existed. TearDown then deletes only the values a test wrote, or
 * the whole key when the test created it, and always removes the ServiceHost key.
 */
using System.Collections;
using System.IO;
using System.Net;
using Microsoft.Win32;
using NUnit.Framework;

namespace Sage.ServiceHost.Tests
{
	[TestFixture]
	public class InstallServiceHostTests
	{
		private const string General = @"Software\Solvinor\General";
		private const string ServiceHostKey = @"SOFTWARE\Sage\ServiceHost";
		/// <summary>
		/// Set in SetUp before any test writes, so TearDown does not remove a General key that was
		/// already there.
		/// </summary>
		private bool _generalExisted;

		[SetUp]
		public void RememberGeneral()
		{
			using (RegistryKey key = Registry.LocalMachine.OpenSubKey(General))
			{
				_generalExisted = key != null;
			}
		}

		[TearDown]
		public void CleanRegistry()
		{
			using (RegistryKey key = Registry.LocalMachine.OpenSubKey(General, true))
			{
				// With false as the second argument, DeleteValue does not throw when the value is
				// absent.
				key.DeleteValue("System Mode", false);
				key.DeleteValue("Enterprise System Directory", false);
			}
			if (!_generalExisted)
			{
				Registry.LocalMachine.DeleteSubKeyTree(General, false);
			}
			Registry.LocalMachine.DeleteSubKeyTree(ServiceHostKey, false);
		}

		/// <summary>
		/// AfterCommit is run only after the values are set, because it reads them. The writer and
		/// both hashtables passed to it are empty.
		/// </summary>
		private static void Install(string systemMode, string enterpriseSystemFolder)
		{
			using (RegistryKey key = Registry.LocalMachine.CreateSubKey(General))
			{
				key.SetValue("System Mode", systemMode);
				key.SetValue("Enterprise System Directory", enterpriseSystemFolder);
			}
			((IInstallServiceHost)new InstallServiceHost()).AfterCommit(TextWriter.Null, new Hashtable(), new Hashtable());
		}

		private static object ServerValue()
		{
			using (RegistryKey key = Registry.LocalMachine.OpenSubKey(ServiceHostKey))
			{
				return key != null ? key.GetValue("Server") : null;
			}
		}

		[Test]
		public void WorkstationInstallRecordsServerAndUninstallRemovesIt()
		{
			// The recorded Server value is the host part of the UNC path, ACCTSRV here.
			Install("Client", @"\\ACCTSRV\Accounting\System");
			Assert.AreEqual("ACCTSRV", ServerValue());
			IConfigureServiceHost configuration = new ConfigureServiceHost();
			Assert.AreEqual(OperationModes.Workstation, configuration.OperationModes);
			Assert.AreEqual("ACCTSRV", configuration.ServerName);
			Assert.AreEqual(WorkstationConnectedState.Disconnected, configuration.WorkstationConnectedState);
			// A server that answers the ping: this machine by another name.
			Install("Client", @"\\localhost\Accounting\System");
			Assert.AreEqual(WorkstationConnectedState.Connected, ((IConfigureServiceHost)new ConfigureServiceHost()).WorkstationConnectedState);

			((IInstallServiceHost)new InstallServiceHost()).AfterUninstall(TextWriter.Null, new Hashtable(), new Hashtable());
			Assert.IsNull(Registry.LocalMachine.OpenSubKey(ServiceHostKey));
			Assert.AreEqual(OperationModes.Server, ((IConfigureServiceHost)new ConfigureServiceHost()).OperationModes);
		}

		[Test]
		public void InstallOnTheServerItselfRemovesTheServerValue()
		{
			Install("Client", @"\\ACCTSRV\Accounting\System");
			// Installing in Enterprise mode with this machine's own host name in the path leaves
			// no Server value, even though the earlier Client install had written one.
			Install("Enterprise", @"\\" + Dns.GetHostName() + @"\Accounting\System");
			Assert.IsNull(ServerValue());
			IConfigureServiceHost configuration = new ConfigureServiceHost();
			Assert.AreEqual(OperationModes.Server, configuration.OperationModes);
			Assert.AreEqual(WorkstationConnectedState.Connected, configuration.WorkstationConnectedState);
		}
	}
}
