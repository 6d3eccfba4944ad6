using System.IO;
using NUnit.Framework;
using Sage.Data.AOF.Tests;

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
			Installer.ProvidersAndCommandMaps();
			Installer.Copy(Path.Combine(TestContext.CurrentContext.TestDirectory, "Services"), Sage.Business.AOF.EntityService.DomainServicesFolder);
		}
	}
}
