using System;
using System.Data;
using System.IO;
using NUnit.Framework;
using Sage.Data.AOF;

namespace Sage.Business.Shared.Tests
{
	/// <summary>
	/// Installs, as an installer would, the data providers and command maps (CommonApplicationData
	/// Sage/Data) and the service registrations (ApplicationData Sage/AOFServices/Domain) before
	/// any test runs.
	/// </summary>
	[SetUpFixture]
	public class Install
	{
		[OneTimeSetUp]
		public void Files()
		{
			string data = Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Sage"), "Data");
			Copy(Path.Combine(Path.Combine(TestContext.CurrentContext.TestDirectory, "Sage", "Data"), "Providers"), Path.Combine(data, "Providers"));
			Copy(Path.Combine(Path.Combine(TestContext.CurrentContext.TestDirectory, "Sage", "Data"), "CommandMaps"), Path.Combine(data, "CommandMaps"));
			Copy(Path.Combine(TestContext.CurrentContext.TestDirectory, "Services"), Sage.Business.AOF.EntityService.DomainServicesFolder);
		}

		private static void Copy(string from, string to)
		{
			Directory.CreateDirectory(to);
			foreach (string file in Directory.GetFiles(from, "*.xml"))
			{
				File.Copy(file, Path.Combine(to, Path.GetFileName(file)), true);
			}
		}
	}

	/// <summary>
	/// A SQLite file reached through the Pervasive provider.
	/// </summary>
	public class FileConnectionInfo : ConnectionInfo
	{
		public readonly string File;

		public FileConnectionInfo(string file) : base("Pervasive") { File = file; }

		protected override string GetConnectionString() { return "Data Source=" + File; }
		protected override IConnectionInfo CreateType() { return new FileConnectionInfo(File); }
	}
}
