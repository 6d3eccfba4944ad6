using System;
using System.IO;
using AxSHDocVw;
using mshtml;
using NUnit.Framework;
using Sage.AOF;
using Sage.Data.CRE;
using Sage.Data.CRE.Transactional;
using Sage.UI.AppShell;

namespace Sage.Presentation.CRE.Tests
{
	/// <summary>
	/// A help page (help/Jobs.chm, costcodes.htm) asks FSDesktopLink, as its script does, to show
	/// itself with the company's descriptions: the page's URL names the AppShell instance, whose
	/// data folder (TestDataFolder, with the GL account field 9 in the sections Division and Base
	/// Account) the link reads.
	/// </summary>
	[TestFixture]
	public class DesktopLinkTests
	{
		[Test]
		public void HelpPageGetsTheDescriptionsOfTheAppShellsCompany()
		{
			string folder = TestDataFolder.Make();
			try
			{
				IDataConnection company = ConnectionFactory.CreateConnection("Estimating Database");
				company.DatabaseQualifier = folder;
				company.Open();
				Section(company, 1, "Division");
				Section(company, 4, "Base Account");
				company.Close();
				// no company opened yet in this process: the link asks the AppShell
				WorkingSet workingSet = new WorkingSet();
				if (workingSet.Contains(WorkingSetConnectionKeys.AccountingConnection, WorkingSetScope.AppDomain))
				{
					workingSet.RemoveValue(WorkingSetConnectionKeys.AccountingConnection, WorkingSetScope.AppDomain);
				}
				GlobalDataStore appShell = new GlobalDataStore();
				appShell.SetData("42DataFolder", folder);
				appShell.Publish("42");

				string url = "mk:@MSITStore:" + Path.Combine(TestContext.CurrentContext.TestDirectory, "help", "Jobs.chm")
					+ "::/costcodes.htm#APPSHELLINSTANCEID=42#content=costcodes.htm";
				AxWebBrowser viewer = new AxWebBrowser();
				object page = url, none = null;
				viewer.Navigate2(ref page, ref none, ref none, ref none, ref none);
				IHTMLElement content = ((IHTMLDocument2)viewer.Document).body;

				FSDesktopLink link = new FSDesktopLink();
				link.ProcessPageText(url, "content", content, false);
				Assert.AreEqual("Cost codes" + Environment.NewLine
					+ "A cost code is charged to a DIVISION and a Base Account; list the %9.4P of a %9.1 in the report.", content.innerText);
				link.ProcessPageText(url, "content", content, true);
				StringAssert.EndsWith("list the Base Accounts of a Division in the report.", content.innerText, "raw: % tokens too");
			}
			finally
			{
				TestDataFolder.Remove(folder);
			}
		}

		private static void Section(IDataConnection company, int section, string description)
		{
			using (IDataCursor cursor = company.CreateCursor("CTL_TS_SECTIONS", CursorMode.ReadWrite, true))
			{
				cursor.RecordBuffer.Clear();
				cursor.RecordBuffer["FLDCODE"] = 9;
				cursor.RecordBuffer["SECTION"] = section;
				cursor.RecordBuffer["CNDESC"] = description;
				((IDataChange)cursor).Insert();
			}
		}
	}
}
