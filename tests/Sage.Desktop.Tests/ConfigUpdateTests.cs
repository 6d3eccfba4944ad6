/*
 * Checks two config updaters against a small task configuration. The first test runs
 * CodebaseUpdater and then TSOfficeUpdater, each taking the text the previous one produced, and
 * inspects the final XML. The second test checks that CodebaseUpdater reports no change and leaves
 * UpdatedConfig null when no task qualifies.
 */
using System.Xml;
using NUnit.Framework;

namespace Sage.Desktop.Tests
{
	[TestFixture]
	public class ConfigUpdateTests
	{
		private const string Config =
			"<Config><Group>" +
			"<Task Assembly='tsDesktopTasks' Type='Solvinor.ApplicationServices.UI.Desktop.SingleInstanceTask'>" +
			"<TaskInfo ID='a' ShortName='GL' LongName='Ledger' Application='gl.exe'/></Task>" +
			"<Task Assembly='tsDesktopTasks' Type='Solvinor.PlatformServices.UI.Desktop.ProgramTask'>" +
			"<TaskInfo ID='ef1c24e1-f941-4635-b1be-dfc3ef81186f' ShortName='PJ' LongName='Projects'/></Task>" +
			"</Group></Config>";

		[Test]
		public void UpdatersMigrateTheTaskConfiguration()
		{
			// Each provider's UpdatedConfig feeds the next one, so the order in the array matters.
			// A provider returning false fails the assertion before its output is read.
			string config = Config;
			foreach (IConfigUpdateProvider provider in new IConfigUpdateProvider[] { new CodebaseUpdater(), new TSOfficeUpdater() })
			{
				Assert.IsTrue(provider.Update(config));
				config = provider.UpdatedConfig;
			}

			XmlDocument doc = new XmlDocument();
			doc.LoadXml(config);
			XmlElement task = (XmlElement)doc.SelectSingleNode("//Task");
			// The input holds two Task elements, and the assertion requires the updaters to leave
			// exactly one.
			Assert.AreEqual(1, doc.SelectNodes("//Task").Count);
			Assert.AreEqual("[tspath://shared]", task.GetAttribute("Codebase"));
			Assert.AreEqual("Sage.ApplicationServices.UI.Desktop.SingleInstanceTask", task.GetAttribute("Type"));
			Assert.AreEqual("gl.exe", ((XmlElement)task.SelectSingleNode("TaskInfo/TaskPolicies/TaskPolicy/PolicyInfo/FileExistsInfo")).GetAttribute("FileSpec"));
		}

		[Test]
		public void CodebaseUpdaterLeavesOtherAssembliesAndSetCodebases()
		{
			CodebaseUpdater updater = new CodebaseUpdater();
			// Neither task qualifies: one names another assembly, and the other already has a
			// Codebase, so Update returns false.
			Assert.IsFalse(updater.Update("<Config><Task Assembly='other'/><Task Assembly='tsInqMnu' Codebase='c:\\app'/></Config>"));
			Assert.IsNull(updater.UpdatedConfig);
		}
	}
}
