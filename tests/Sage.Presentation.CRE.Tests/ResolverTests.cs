using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using NUnit.Framework;
using Sage.AOF;
using Sage.Data.AOF.Tests;
using Sage.Data.CRE;

namespace Sage.Presentation.CRE.Tests
{
	/// <summary>
	/// Installs, as an installer would, the data providers and command maps (CommonApplicationData
	/// Sage/Data) and the entity services (ApplicationData Sage/AOFServices/Domain).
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

	/// <summary>
	/// Table sets resolved on a data folder of the engine (TestDataFolder): file type JCM with one
	/// class, ACME, whose name the file locations ask for; one file, ACME.JCM.
	/// </summary>
	[TestFixture]
	public class ResolverTests
	{
		private string _folder;
		private readonly List<string> _dialogs = new List<string>();
		private string _name;

		[SetUp]
		public void Folder()
		{
			_folder = TestDataFolder.Make();
			CurrentConnectionInfo.SetAccountingInfo(new AccountingConnectionInfo(_folder));
			_dialogs.Clear();
		}

		[TearDown]
		public void Remove()
		{
			TestDataFolder.Remove(_folder);
		}

		private static ResolverAgent Agent(TableSetResolver resolver, string table)
		{
			resolver.BaseTableNames.Add(table);
			ResolverAgent agent = new ResolverAgent();
			agent.Resolvers.Add(resolver);
			agent.ValidationAgents.AddAgent(new TableAccessibleValidationAgent());
			return agent;
		}

		/// <summary>
		/// Activates the agent while a timer answers its dialogs as a user would: the name dialog
		/// gets _name and OK (Cancel when _name is null), a message box Yes. Their texts go to
		/// _dialogs. A click is posted, so the timer goes on while the dialog it opens is shown.
		/// </summary>
		private void Activate(ResolverAgent agent)
		{
			List<Form> answered = new List<Form>();
			Timer timer = new Timer();
			timer.Interval = 100;
			timer.Tick += delegate
			{
				foreach (Form form in Application.OpenForms.Cast<Form>().ToArray())
				{
					if (!form.Visible || answered.Contains(form))
					{
						continue;
					}
					TableSetAskName ask = form as TableSetAskName;
					Button click = null;
					if (ask != null)
					{
						_dialogs.Add(ask.Text + ": " + ask.SelectedName);
						ask.Controls[1].Text = _name;
						click = (Button)(_name == null ? ask.CancelButton : ask.AcceptButton);
					}
					else if (form.GetType().Name.Contains("MessageBox"))
					{
						_dialogs.Add((string)form.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form));
						click = form.Controls.OfType<Button>().First(b => b.Text.Replace("&", "") == "Yes");
					}
					if (click != null)
					{
						answered.Add(form);
						form.BeginInvoke((MethodInvoker)click.PerformClick);
					}
				}
			};
			timer.Start();
			try
			{
				agent.Activate(new WorkingSet());
			}
			finally
			{
				timer.Dispose();
			}
		}

		[Test]
		public void ResolverAsksForANameCreatesTheFileAndValidatesItsTables()
		{
			TableSetResolver resolver = new TableSetResolver("JCM", 1, CurrentConnectionInfo.GetAccountingInfo());
			resolver.Creatable = true;
			_name = "BETA";
			Activate(Agent(resolver, "COST_CODE"));

			Assert.AreEqual(new string[] { "Jobs data file: ACME", "BETA.JCM" + Environment.NewLine + Environment.NewLine + "File not found. Okay to create?" }, _dialogs.ToArray());
			Assert.AreEqual(new object[] { ResolveStatus.Resolved, "BETA.JCM", "JCM_BETA_COST_CODE" },
				new object[] { resolver.Status, resolver.FileName, resolver.ResolvedTableNames[0] });
			using (tsDbConnection connection = TestDataFolder.Connect(_folder))
			{
				tsDbCommand count = connection.CreateCommand();
				count.CommandText = "SELECT COUNT(*) FROM JCM_BETA_COST_CODE";
				Assert.AreEqual(0, Convert.ToInt32(count.ExecuteScalar()));
			}
		}

		/// <summary>
		/// The first exception of a type in the chain an agent's activation error wraps.
		/// </summary>
		private static T Inner<T>(Exception e) where T : Exception
		{
			while (e != null && !(e is T))
			{
				e = e.InnerException;
			}
			return (T)e;
		}

		[Test]
		public void TheOneFileIsTakenWithoutAskingAndItsTablesMustOpen()
		{
			TableSetResolver resolver = new TableSetResolver("JCM", 1, CurrentConnectionInfo.GetAccountingInfo());
			Activate(Agent(resolver, "COST_CODE"));
			Assert.AreEqual(new object[] { ResolveStatus.Resolved, "ACME.JCM", 0 }, new object[] { resolver.Status, resolver.FileName, _dialogs.Count });

			resolver = new TableSetResolver("JCM", 1, CurrentConnectionInfo.GetAccountingInfo());
			Exception e = Assert.Catch(delegate { Activate(Agent(resolver, "NO_SUCH_TABLE")); });
			Assert.AreSame(resolver, Inner<ResolveValidationException>(e).Resolver);
		}

		[Test]
		public void CancelAndMissingFilesEndTheRunUnlessOptional()
		{
			TableSetResolver resolver = new TableSetResolver("JCM", 1, CurrentConnectionInfo.GetAccountingInfo());
			resolver.Creatable = true;
			_name = null;
			Assert.IsNotNull(Inner<ResolveCancelException>(Assert.Catch(delegate { Activate(Agent(resolver, "COST_CODE")); })));
			Assert.AreEqual(new object[] { ResolveStatus.Cancelled, "" }, new object[] { resolver.Status, resolver.FileName });

			File.Delete(Path.Combine(_folder, "ACME.JCM"));
			Directory.Delete(Path.Combine(_folder, "PVData", "ACME_JCM"), true);
			resolver = new TableSetResolver("JCM", 1, CurrentConnectionInfo.GetAccountingInfo());
			Assert.AreSame(resolver, Inner<TableSetNotAvailableException>(Assert.Catch(delegate { Activate(Agent(resolver, "COST_CODE")); })).Resolver);
			resolver = new TableSetResolver("JCM", 1, CurrentConnectionInfo.GetAccountingInfo());
			resolver.Optional = true;
			Activate(Agent(resolver, "COST_CODE"));
			Assert.AreEqual(ResolveStatus.NotAvailable, resolver.Status);
		}
	}
}
