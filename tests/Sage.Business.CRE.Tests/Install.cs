using System;
using System.IO;
using NUnit.Framework;
using Sage.Data.AOF;

namespace Sage.Business.CRE.Tests
{
	/// <summary>
	/// Installs, as an installer would, the data providers and command maps (CommonApplicationData
	/// Sage/Data) and the entity services (ApplicationData Sage/AOFServices/Domain), and makes the
	/// sample company, before any test runs.
	/// </summary>
	[SetUpFixture]
	public class Install
	{
		[OneTimeSetUp]
		public void Files()
		{
			string shipped = Path.Combine(TestContext.CurrentContext.TestDirectory, "Sage", "Data");
			string data = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Sage", "Data");
			Copy(Path.Combine(shipped, "Providers"), Path.Combine(data, "Providers"));
			Copy(Path.Combine(shipped, "CommandMaps"), Path.Combine(data, "CommandMaps"));
			Copy(Path.Combine(TestContext.CurrentContext.TestDirectory, "Services"), Sage.Business.AOF.EntityService.DomainServicesFolder);
			ConstructionData.Make();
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
