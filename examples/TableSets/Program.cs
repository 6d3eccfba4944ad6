using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using AxSHDocVw;
using mshtml;
using Sage.AOF;
using Sage.Configuration;
using Sage.Data.CRE;
using Sage.Data.CRE.Transactional;
using Sage.Presentation.CRE;
using Sage.Remoting;
using Sage.UI.AppShell;

namespace TableSets
{
	/// <summary>
	/// Resolves job files (file type JCM) on a data folder it makes with the engine's own calls:
	/// one file is taken without a question; with two the TableSetAskName dialog asks; a creatable
	/// resolver offers to create a new file. TableAccessibleValidationAgent opens each resolved
	/// table and refuses a missing one. Then FSDesktopLink puts the company's section names into
	/// the example's help page, finding the company through the AppShell instance named in the
	/// page's URL. The dialogs' texts are printed; with --demo the program answers them itself.
	/// </summary>
	public static class Program
	{
		private static bool _demo;
		private static readonly Queue<string> _names = new Queue<string>();
		private static readonly Dictionary<Form, DateTime> _seen = new Dictionary<Form, DateTime>();

		[STAThread]
		public static int Main(string[] args)
		{
			_demo = args.Contains("--demo");
			args = args.Where(a => a != "--demo").ToArray();
			string folder = args.Length > 0 ? args[0] : Path.Combine(Path.GetTempPath(), "TableSets-example");
			string second = args.Length > 1 ? args[1] : "BETA";
			string created = args.Length > 2 ? args[2] : "GAMMA";
			string first = args.Length > 3 ? args[3] : "Division";
			string other = args.Length > 4 ? args[4] : "Base Account";

			MakeDataFolder(folder, first, other);
			CurrentConnectionInfo.SetAccountingInfo(new AccountingConnectionInfo(folder));
			Console.WriteLine("1. data folder {0}: TS.CTL (file locations ask for JCM names; sections {1}, {2}) and ACME.JCM", folder, first, other);
			Timer answer = new Timer();
			answer.Interval = 200;
			answer.Tick += delegate { Answer(); };
			answer.Start();

			Resolve("2. one file", false, "COST_CODE");
			using (IDataConnection connection = DataFiles.Open(folder))
			{
				connection.CreateFile(second + ".JCM", Path.Combine(PathRegistrar.ResolveUrl("tsPath://Accounting.Miscellaneous"), "JCM.dct"), 0);
			}
			_names.Enqueue("NOSUCH");
			_names.Enqueue(second);
			Resolve("3. two files (" + second + ".JCM made)", false, "COST_CODE");
			_names.Enqueue(created);
			Resolve("4. creatable", true, "COST_CODE");
			_names.Enqueue("ACME");
			Resolve("5. a missing table", false, "NO_SUCH_TABLE");
			answer.Dispose();

			// The help page runs in the help viewer, which has no company open: it asks the AppShell.
			string id = System.Diagnostics.Process.GetCurrentProcess().Id.ToString();
			GlobalDataStore appShell = new GlobalDataStore();
			appShell.SetData(id + "DataFolder", folder);
			appShell.Publish(id);
			new WorkingSet().RemoveValue(WorkingSetConnectionKeys.AccountingConnection, WorkingSetScope.AppDomain);
			string url = "mk:@MSITStore:" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "help", "Jobs.chm")
				+ "::/jobs.htm#APPSHELLINSTANCEID=" + id + "#content=jobs.htm";
			AxWebBrowser viewer = new AxWebBrowser();
			object page = url, none = null;
			viewer.Navigate2(ref page, ref none, ref none, ref none, ref none);
			IHTMLElement content = ((IHTMLDocument2)viewer.Document).body;
			Console.WriteLine("6. help page {0}:{1}   {2}", url, Environment.NewLine, content.innerText.Replace(Environment.NewLine, " / "));
			FSDesktopLink link = new FSDesktopLink();
			link.ProcessPageText(url, "content", content, false);
			Console.WriteLine("7. FSDesktopLink, AppShell instance {0}:{1}   {2}", id, Environment.NewLine, content.innerText.Replace(Environment.NewLine, " / "));
			link.ProcessPageText(url, "content", content, true);
			Console.WriteLine("8. raw (% tokens too):{0}   {1}", Environment.NewLine, content.innerText.Replace(Environment.NewLine, " / "));
			ChannelRegistrar.UnregisterPipe();
			return 0;
		}

		/// <summary>
		/// A ResolverAgent with one resolver of JCM files and the table access check, activated.
		/// </summary>
		private static void Resolve(string step, bool creatable, string table)
		{
			TableSetResolver resolver = new TableSetResolver("JCM", 1, CurrentConnectionInfo.GetAccountingInfo());
			resolver.Creatable = creatable;
			resolver.BaseTableNames.Add(table);
			ResolverAgent agent = new ResolverAgent();
			agent.Resolvers.Add(resolver);
			agent.ValidationAgents.AddAgent(new TableAccessibleValidationAgent());
			try
			{
				agent.Activate(new WorkingSet());
				Console.WriteLine("{0}: {1} {2}, table {3} opened", step, resolver.Status, resolver.FileName, resolver.ResolvedTableNames[0]);
			}
			catch (Exception e)
			{
				while (e.InnerException != null && !(e is ResolveException)) e = e.InnerException;
				Console.WriteLine("{0}: {1} {2}, refused: {3}", step, resolver.Status, resolver.FileName, e.Message.Split('\n')[0]);
			}
		}

		/// <summary>
		/// Prints each dialog that opens; with --demo types the next name into the name dialog and
		/// presses OK, and presses Yes or OK in a message box. A click is posted, so the timer goes
		/// on while the dialog it opens is shown.
		/// </summary>
		private static void Answer()
		{
			Form box = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Visible && f.GetType().Name.Contains("MessageBox"));
			Form form = box ?? Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Visible && f is TableSetAskName);
			// Each dialog is printed once; the demo answers the name dialog again when it stays open.
			if (form == null || (_seen.ContainsKey(form) && (!_demo || DateTime.Now - _seen[form] < TimeSpan.FromSeconds(1)))) return;
			_seen[form] = DateTime.Now;
			Button click;
			if (box != null)
			{
				Console.WriteLine("   message: {0}", ((string)box.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(box)).Replace(Environment.NewLine, " "));
				click = box.Controls.OfType<Button>().FirstOrDefault(b => b.Text.Replace("&", "") == "Yes") ?? box.Controls.OfType<Button>().First();
			}
			else
			{
				ComboBox names = (ComboBox)form.Controls[1];
				Console.WriteLine("   dialog '{0}': {1} choices: {2}", form.Text, form.Controls[0].Text, string.Join(", ", names.Items.Cast<string>()));
				click = (Button)(_names.Count > 0 ? form.AcceptButton : form.CancelButton);
				if (_demo && _names.Count > 0)
				{
					names.Text = _names.Dequeue();
				}
				if (_demo) Console.WriteLine("   {0} {1}", names.Text, click.Text);
			}
			if (_demo) form.BeginInvoke((MethodInvoker)click.PerformClick);
		}

		/// <summary>
		/// The system folder (file types, dictionaries CTL.dct and JCM.dct) and the data folder
		/// (TS.CTL and ACME.JCM), through a Transactional connection.
		/// </summary>
		private static void MakeDataFolder(string folder, string first, string other)
		{
			string misc = PathRegistrar.ResolveUrl("tsPath://Accounting.Miscellaneous");
			if (Directory.Exists(misc)) Directory.Delete(misc, true);
			Directory.CreateDirectory(misc);
			File.WriteAllText(Path.Combine(misc, "TS.NAM"), "JCM Jobs ACME\n");
			DataFolder system = new DataFolder(misc, CursorMode.Compatible, "", "");
			DataFiles.Dictionary(system, Path.Combine(misc, "CTL.dct"), DataFiles.Definitions("CT", 'L', "TS",
				"File Locations", 1, new string[] { "FILEABR A3 File type", "ASKNAME B", "DATAPTH A60 Data path" },
				"Sections", 2, new string[] { "FLDCODE U2", "SECTION U2", "CNDESC A20", "CSTYPE U2", "CSLEN U2", "CNPUNCT A1", "CNTDEC A1", "CNTRJ B", "CNTCAP B" }));
			DataFiles.Dictionary(system, Path.Combine(misc, "JCM.dct"), DataFiles.Definitions("JC", 'M', "Jobs",
				"Cost Code", 1, new string[] { "CODE A6 Cost code", "DESCRIPTION A30 Description" }));
			// The CreateFile template JCM.def: the dictionary of a data file made from JCM.dct.
			string defaults = PathRegistrar.ResolveUrl("tsPath://Accounting.DefaultData");
			if (Directory.Exists(defaults)) Directory.Delete(defaults, true);
			Directory.CreateDirectory(defaults);
			XioDataFile template = new XioDataFile(system);
			template.Create(Path.Combine(defaults, "JCM.JCM"), Path.Combine(misc, "JCM.dct"), 0, 0, 0, CursorMode.New);
			template.Close();
			File.Copy(Path.Combine(defaults, "PVData", "JCM_JCM", "JCM.dct"), Path.Combine(defaults, "JCM.def"));
			system.Close();

			if (Directory.Exists(folder)) Directory.Delete(folder, true);
			Directory.CreateDirectory(folder);
			IDataConnection connection = DataFiles.Open(folder);
			connection.CreateFile("TS.CTL", Path.Combine(misc, "CTL.dct"), 0);
			connection.CreateFile("ACME.JCM", Path.Combine(misc, "JCM.dct"), 0);
			DataFiles.Insert(connection, "CTL_TS_FILE_LOCATIONS", "FILEABR", "JCM", "ASKNAME", true);
			DataFiles.Insert(connection, "CTL_TS_SECTIONS", "FLDCODE", 9, "SECTION", 1, "CNDESC", first);
			DataFiles.Insert(connection, "CTL_TS_SECTIONS", "FLDCODE", 9, "SECTION", 2, "CNDESC", other);
			DataFiles.Insert(connection, "JCM_ACME_COST_CODE", "CODE", "100", "DESCRIPTION", "Site work");
			connection.Close();
		}
	}
}
