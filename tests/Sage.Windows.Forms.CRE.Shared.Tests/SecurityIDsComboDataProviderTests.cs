/*
 * Checks that the security ID provider reads Security.xml from the folder named by the registry
 * value System Directory. It must list groups before operators, even though the file lists the
 * user first. The test points that value at a new temporary folder, then puts the registry and the
 * folder back.
 */
using System;
using System.Data;
using System.IO;
using Microsoft.Win32;
using NUnit.Framework;

namespace Sage.Windows.Forms.CRE.Shared.Tests
{
	/// <summary>
	/// The security ID provider lists the system's groups, then its operators, by ID with their
	/// type and full name.
	/// </summary>
	[TestFixture]
	public class SecurityIDsComboDataProviderTests
	{
		[Test]
		public void ListsGroupsThenOperators()
		{
			string folder = Path.Combine(Path.GetTempPath(), "SecurityIDsTest" + Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(folder);
			File.WriteAllText(Path.Combine(folder, "Security.xml"),
				"<Security><User ID='SMITH' Name='John Smith'/><Group ID='ADMIN' Name='Administrators'/></Security>");
			// Opened only to learn whether the key already existed, so that the finally block
			// deletes the key only if this test made it.
			RegistryKey existing = Registry.LocalMachine.OpenSubKey(@"Software\Solvinor\General");
			if (existing != null)
				existing.Close();
			RegistryKey key = Registry.LocalMachine.CreateSubKey(@"Software\Solvinor\General");
			// The value before the test; when it is null the finally block deletes the value
			// instead of restoring it.
			object before = key.GetValue("System Directory");
			key.SetValue("System Directory", folder);
			try
			{
				DataTable ids = new SecurityIDsComboDataProvider().GridDataSource;
				Assert.AreEqual(2, ids.Rows.Count);
				Assert.AreEqual(new object[] { "ADMIN", "Group", "Administrators" }, ids.Rows[0].ItemArray);
				Assert.AreEqual(new object[] { "SMITH", "Operator", "John Smith" }, ids.Rows[1].ItemArray);
			}
			finally
			{
				if (before == null)
					key.DeleteValue("System Directory");
				else
					key.SetValue("System Directory", before);
				key.Close();
				if (existing == null)
					Registry.LocalMachine.DeleteSubKey(@"Software\Solvinor\General");
				Directory.Delete(folder, true);
			}
		}
	}
}
