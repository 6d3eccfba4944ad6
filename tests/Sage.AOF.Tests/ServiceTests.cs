/*
 * Exercises service hosting and discovery: a ServiceFactory reading service definitions from the
 * test directory's Services folder, the runtime licence check that guards Execute and
 * ExecuteAndReturn, the per-user DataServices singleton, and ServiceLocator's cached view of the
 * machine registry. A second fixture covers SettingsCoordinator storage. Tests that touch user
 * folders or the registry undo their changes in finally blocks so that later runs start clean.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.IO;
using Microsoft.Win32;
using NUnit.Framework;
using Sage.AOF;

namespace Sage.AOF.Tests
{
	[TestFixture]
	public class ServiceTests
	{
		private static ServiceFactory Factory()
		{
			return new ServiceFactory(Path.Combine(TestContext.CurrentContext.TestDirectory, "Services"));
		}

		[Test]
		public void ServiceWithoutItsRuntimeLicenceKeyIsRefused()
		{
			ServiceFactory factory = Factory();
			Assert.IsTrue(factory.Contains("Greetings"));

			// The key passed here differs from GreetingService.TestRuntimeLicense, so both calls
			// below must be refused.
			IService service = factory.Service("Greetings", new string[] { "some-other-key" });

			Hashtable input = new Hashtable();
			input["Name"] = "Ann";
			LicenseException e = Assert.Throws<LicenseException>(delegate { service.Execute("Greeter", input); });
			Assert.AreEqual("The caller is not licensed to use the service GreetingService: no runtime licence key of the service was given.", e.Message);
			Assert.Throws<LicenseException>(delegate { service.ExecuteAndReturn("Greeter", input, new string[] { "Message" }); });
		}

		[Test]
		public void DataServicesReadTheUsersAofServicesFolder()
		{
			string folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Sage", "AOFServices", "Data");
			string file = Path.Combine(folder, "Sage.AOF.Tests.xml");
			Directory.CreateDirectory(folder);
			// Overwrites any copy left from an earlier run; the finally block removes it so the
			// user's folder is left as it was.
			File.Copy(Path.Combine(TestContext.CurrentContext.TestDirectory, "Services", "Greetings.xml"), file, true);
			try
			{
				Assert.IsTrue(Services.DataServices.Contains("Greetings"));
				Assert.AreSame(Services.DataServices, Services.DataServices);
			}
			finally
			{
				File.Delete(file);
			}
		}

		[Test]
		public void ServiceLocatorReadsLocationsFromTheDataRegistry()
		{
			// Both test values are written under LocalMachine and deleted again in the finally
			// block.
			const string key = @"Software\Sage\Services\ServiceLocations\Locations";
			using (RegistryKey locations = Registry.LocalMachine.CreateSubKey(key))
			{
				locations.SetValue("AofTestsRemote", "tcp://server:9000/Greetings");
				locations.SetValue("AofTestsLocal", "LocalHost");
			}
			try
			{
				// Drops locations cached by earlier tests so that Locate reads the values just
				// written.
				ServiceLocator.ClearCache();
				Assert.AreEqual("tcp://server:9000/Greetings", ServiceLocator.Locate("AofTestsRemote"));
				// A location of "LocalHost" is reported as null, the same as an unregistered name.
				Assert.IsNull(ServiceLocator.Locate("AofTestsLocal"));
				Assert.IsNull(ServiceLocator.Locate("AofTestsMissing"));
				// SetServiceLocation returns the location it replaces, and Locate sees the new one
				// at once.
				Assert.AreEqual("tcp://server:9000/Greetings", ServiceLocator.SetServiceLocation("AofTestsRemote", "tcp://other:1/G"));
				Assert.AreEqual("tcp://other:1/G", ServiceLocator.Locate("AofTestsRemote"));
			}
			finally
			{
				using (RegistryKey locations = Registry.LocalMachine.OpenSubKey(key, true))
				{
					locations.DeleteValue("AofTestsRemote");
					locations.DeleteValue("AofTestsLocal");
				}
				// Cleared again so that no later test sees the deleted entries.
				ServiceLocator.ClearCache();
			}
		}
	}

	[TestFixture]
	public class SettingsTests
	{
		[Test]
		public void SettingsCoordinatorStoresLoadsAndAsksListenersToSave()
		{
			SettingsCoordinator settings = new SettingsCoordinator();
			settings.BucketName = "Sage.AOF.Tests";
			CommandState state = new CommandState();
			state.Checked = true;
			state.Visible = false;
			// The state is written by this Save handler; the test relies on SaveSettings raising
			// Save to get it stored.
			settings.Save += delegate { settings.Store("state.xml", state, false); };

			settings.SaveSettings();
			CommandState loaded = (CommandState)settings.Load("state.xml", typeof(CommandState), false);

			Assert.IsTrue(loaded.Checked);
			Assert.IsFalse(loaded.Visible);
			// Enabled was never set, so true here is CommandState's default carried through
			// storage.
			Assert.IsTrue(loaded.Enabled);
			// A name that was never stored loads as null.
			Assert.IsNull(settings.Load("never-stored.xml", typeof(CommandState), false));
		}
	}
}
