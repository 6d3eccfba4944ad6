using System;
using System.Data;
using System.Windows.Forms;
using NUnit.Framework;
using Sage.AOF;
using Sage.Business.CRE.Tests;
using Sage.Configuration;
using Sage.Data.CRE;

namespace Sage.Windows.Forms.CRE.Shared.Tests
{
	/// <summary>
	/// The shared parts of the accounting screens on the sample company: a service proxy in the
	/// working set serving shared tables, the combo grid's data provider, an agent activated with
	/// the standard handling, descriptions replaced on a form, data files checked and reserved.
	/// </summary>
	[TestFixture]
	public class SharedPartsTests
	{
		private const string Jobs = "RAW_DB_COMMANDS:SELECT JOB, JDESC FROM JCM_MASTER_JOB";

		[Test]
		public void SharedPartsWorkOnTheCompany()
		{
			ConstructionData.Make();
			AccountingConnectionInfo company = new AccountingConnectionInfo(PathRegistrar.ResolveUrl(ConstructionData.Folder));
			CurrentConnectionInfo.SetAccountingInfo(company);

			WorkingSet ws = new WorkingSet();
			ws.AddValue("ServiceProxy", new ServiceProxy(company));
			DataTable jobs = SharedDataHelpers.RetrieveDataTable(ws, null, Jobs, "Jobs");
			Assert.AreEqual("03-001", jobs.Rows[0]["JOB"]);
			Assert.AreSame(jobs, ws.GetValue("Jobs"));

			ComboDropGridDataProvider provider = new ComboDropGridDataProvider();
			provider.Command = Jobs;
			provider.ReturnTableName = "Jobs";
			provider.SourceTableName = "JCM_MASTER_JOB";
			provider.ValueMember = "JOB";
			provider.Requery();
			Assert.AreEqual(jobs.Rows.Count, provider.GridDataSource.Rows.Count);
			Assert.IsTrue(provider.FindExact("03-001"));

			Flag flag = new Flag();
			AgentActivator.Activate(flag, ws);
			Assert.IsTrue((bool)ws.GetValue("Activated"));

			Form form = new Form();
			form.Text = "[9.4P]";
			CustomDescriptionReplacer replacer = new CustomDescriptionReplacer();
			replacer.Parent = form;
			form.Controls.Add(new SolvinorLayoutControl());
			form.Show();
			form.PerformLayout();
			Assert.AreEqual("Base Accounts", form.Text);
			form.Close();

			DataFileAccessibilityChecker checker = new DataFileAccessibilityChecker(PathRegistrar.ResolveUrl(ConstructionData.Folder), "", "", true);
			checker.AddDataFileToFileList("MASTER.JCM");
			checker.AddDataFileToFileList("MASTER.GLM");
			Assert.IsTrue(checker.EnsureFileListAccessibility());
			checker.ReleaseFiles();
		}

		private class Flag : Agent
		{
			protected override void OnActivate()
			{
				workingSet.AddValue("Activated", true);
			}
		}
	}
}
