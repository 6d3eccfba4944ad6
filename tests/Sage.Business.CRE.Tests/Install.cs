using System.IO;
using NUnit.Framework;
using Sage.Data.AOF.Tests;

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
			Installer.ProvidersAndCommandMaps();
			Installer.Copy(Path.Combine(TestContext.CurrentContext.TestDirectory, "Services"), Sage.Business.AOF.EntityService.DomainServicesFolder);
			ConstructionData.Make();
		}
	}
}
