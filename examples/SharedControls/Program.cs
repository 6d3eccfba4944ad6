/*
 * Seeds a sample company and runs a form that hosts the shared controls and helpers over it,
 * optionally under the scripted demo. Main writes jobs and a cost code into the data and points
 * the current connection at the company. While the form is being built, it redirects a registry
 * System Directory value, then restores that value. The form's constructor places the fields,
 * attaches data providers and extenders, and activates the agents on its working set, which also
 * holds the service proxy. Print then hooks each control's events to console output. The Load and
 * Save buttons reach the data through that proxy in the working set.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using Microsoft.Win32;
using Sage.AOF;
using Sage.Business.CRE.Tests;
using Sage.Configuration;
using Sage.Data.CRE;
using Sage.Data.CRE.Transactional;
using Sage.Windows.Forms.CRE.Shared;
using Sage.Windows.Forms.Shared;
using Syncfusion.Windows.Forms.Grid;
using static Sage.Data.CRE.DataFiles;

namespace SharedControlsExample
{
	/// <summary>
	/// A host form of the shared controls (038) and helpers (037) on the sample company: a job and a
	/// security ID chosen in combos with drop-down grids, a trade typed into a combo, a month, a
	/// description with a tip when it is too wide, a grid whose cost code cells are edited in a
	/// combo, more of them in a collapsed container, a note page, and buttons that load, check,
	/// ask and save through the helpers. Each control prints what it does when used.
	/// </summary>
	public class SharedControlsForm : Form
	{
		/// <summary>
		/// Shared by the Job combo's provider and the Load jobs button, so both read the same two
		/// columns.
		/// </summary>
		public const string Jobs = "RAW_DB_COMMANDS:SELECT JOB, JDESC FROM JCM_MASTER_JOB";
		/// <summary>
		/// Shared by the agents, the grid cell models and the Save handler, which reads the proxy
		/// back under the key "ServiceProxy".
		/// </summary>
		internal readonly WorkingSet ws = new WorkingSet();
		internal readonly ComboBoxExt1 job = new ComboBoxExt1(), securityId = new ComboBoxExt1();
		internal readonly ComboBoxAdv1 trade = new ComboBoxAdv1();
		internal readonly ComboBox month = new ComboBox();
		internal readonly TextBox description = new TextBox();
		internal readonly DataEntryTipControl tip = new DataEntryTipControl();
		/// <summary>
		/// Assigned once in the constructor by Grid, so they are declared without initialisers.
		/// </summary>
		internal readonly GridControl costCodes, moreCostCodes;
		internal readonly CollapsableContainerControl more = new CollapsableContainerControl();
		internal readonly OnScreenTextControl notes = new OnScreenTextControl();
		internal readonly Button load = new Button(), check = new Button(), delete = new Button(), save = new Button();
		internal readonly SuperTargetButton close = new SuperTargetButton();
		internal readonly DynamicToolTipAgent tips = new DynamicToolTipAgent();
		internal readonly Label costCodesLabel = new Label();

		public SharedControlsForm(AccountingConnectionInfo company)
		{
			Text = "Job costing";
			ClientSize = new Size(760, 560);
			// The proxy is put into the working set before the agents are activated on it at the
			// end of the constructor.
			ws.AddValue("ServiceProxy", new ServiceProxy(company, "Job costing"));
			SolvinorLayoutControl header = new SolvinorLayoutControl();
			header.Dock = DockStyle.Top;
			header.Height = 60;
			header.ApplicationTitle = "Job costing";
			Controls.Add(header);

			// Fields step down 30 pixels from y 76, and the tip icon at x 316 sits just right of
			// the Job box, which ends at 110 + 200 = 310.
			Field("Job", job, 76);
			tip.Location = new Point(316, 70);
			tip.SetHoverTipText("Type the job's number as 03-001, or choose it in the list.");
			tip.TipWindowFilePath = Path.Combine(Application.StartupPath, "help", "Jobs.html");
			Controls.Add(tip);
			Field("Description", description, 106);
			description.ReadOnly = true;
			Field("Security ID", securityId, 136);
			Field("Trade", trade, 166);
			trade.Items.AddRange(new object[] { "Carpentry", "Cladding", "Concrete", "Electrical", "Plumbing" });
			Field("Month", month, 196);
			month.DropDownStyle = ComboBoxStyle.DropDownList;
			new MonthComboBoxExtender().SetPopulateMonth(month, true);

			// Both providers show two columns, with the first as the value member, for example JOB
			// for jobs.
			ComboDropGridDataProvider jobs = Provider(Jobs, "Jobs", "JCM_MASTER_JOB", "JOB", "Job", "Description");
			ComboDropGridDataProvider codes = Provider("RAW_DB_COMMANDS:SELECT PHASE, PDESC FROM JCM_MASTER_COST_CODE", "CostCodes", "JCM_MASTER_COST_CODE", "PHASE", "Cost code", "Description");
			ComboDropGridAgent combos = new ComboDropGridAgent();
			combos.SetDataProvider(job, jobs);
			combos.SetDataProvider(securityId, new SecurityIDsComboDataProvider());
			costCodesLabel.Text = "Cost codes; hours go to the job's [9.4P]";
			costCodesLabel.Bounds = new Rectangle(12, 232, 340, 16);
			Controls.Add(costCodesLabel);
			// Both grids share the cost code provider: this one has 3 rows starting with "1-040",
			// and the second has 2 rows starting with "2-810".
			costCodes = Grid(codes, 3, "1-040");
			costCodes.Bounds = new Rectangle(12, 250, 340, 100);
			Controls.Add(costCodes);
			moreCostCodes = Grid(codes, 2, "2-810");
			moreCostCodes.Height = 80;
			more.HeaderTitle = "More cost codes";
			more.SetControlInContainer(moreCostCodes);
			more.Bounds = new Rectangle(12, 360, 340, 120);
			// The container starts collapsed; the demo's expand click toggles it and the handler
			// in Print reports the new state.
			more.ExpandedState = false;
			Controls.Add(more);

			Panel notesPanel = new Panel();
			notesPanel.Location = new Point(380, 76);
			notesPanel.Height = 200;
			// The extender caps the panel's width at 360; the Shown handler prints the width that
			// results.
			new PanelExtender().SetMaxWidth(notesPanel, 360);
			notesPanel.Controls.Add(notes);
			notes.Dock = DockStyle.Fill;
			notes.BrowserMode = true;
			Controls.Add(notesPanel);

			Button[] buttons = { load, check, delete, save, close };
			string[] captions = { "&Load jobs", "C&heck files", "&Delete job", "&Save job", "&Close" };
			for (int i = 0; i < buttons.Length; i++)
			{
				buttons[i].Text = captions[i];
				// Buttons are 92 wide and 100 apart from x 12, at x 12, 112, 212, 312 and 412.
				buttons[i].Bounds = new Rectangle(12 + i * 100, 520, 92, 26);
				Controls.Add(buttons[i]);
			}
			RequiredControlEntryExtender required = new RequiredControlEntryExtender();
			required.SetRequired(job, true);
			required.SuperTargetControls = new Control[] { close };
			required.SetHostControl(this);
			CustomDescriptionReplacer replacer = new CustomDescriptionReplacer();
			replacer.Parent = this;

			tips.ParentControl = this;
			tips.SetEnableDynamicTooltip(description, true);
			// The agents are activated only after every control is set up and the working set
			// holds the proxy.
			AgentActivator.Activate(combos, ws);
			AgentActivator.Activate(tips, ws);
			// Handlers are hooked before the form is shown, so the first uses of each control are
			// reported.
			Print();
			Load += delegate
			{
				// The note page loads the same HTML file as the tip window, once the form is
				// loading.
				notes.SetHtmlFileSource(tip.TipWindowFilePath);
				notes.SetBrowserScrollBar(false);
			};
		}

		private void Field(string caption, Control box, int top)
		{
			Label label = new Label();
			label.Text = caption;
			label.Bounds = new Rectangle(12, top + 3, 90, 20);
			box.Bounds = new Rectangle(110, top, 200, 22);
			Controls.Add(label);
			Controls.Add(box);
		}

		/// <summary>
		/// Headings are added in column order after the provider's other settings.
		/// </summary>
		private static ComboDropGridDataProvider Provider(string command, string table, string source, string value, params string[] headings)
		{
			ComboDropGridDataProvider provider = new ComboDropGridDataProvider();
			provider.Command = command;
			provider.ReturnTableName = table;
			provider.SourceTableName = source;
			provider.ValueMember = value;
			provider.ColumnHeadings.AddRange(headings);
			return provider;
		}

		// A grid of cost codes and hours; the cost code cells are edited in a ComboBoxExt1 listing the
		// provider's cost codes.
		private GridControl Grid(IComboDropGridDataProvider codes, int rows, string first)
		{
			GridControl grid = new GridControl();
			// Column 1 holds cost codes and column 2 holds hours; row 0 holds the headings.
			grid.ColCount = 2;
			grid.RowCount = rows;
			grid.Model.Options.ActivateCurrentCellBehavior = GridCellActivateAction.ClickOnCell;
			// The cell model is registered under "CostCode" before any cell names that type below.
			grid.CellModels.Add("CostCode", new ComboBoxExt1GridCellModel(grid.Model, codes, ws, "CostCodes"));
			grid[0, 1].Text = "Cost code";
			grid[0, 2].Text = "Hours";
			for (int row = 1; row <= rows; row++)
			{
				grid[row, 1].CellType = "CostCode";
				// Only row 1 is given a starting code; the other rows start empty.
				grid[row, 1].CellValue = row == 1 ? first : "";
			}
			grid.CurrentCellEditingComplete += delegate
			{
				// Prints column 1 of the current row whichever column was edited, so editing hours
				// reprints the row's cost code.
				Console.WriteLine("cost code cell {0} is now {1}", grid.CurrentCell.RowIndex, grid[grid.CurrentCell.RowIndex, 1].CellValue);
			};
			return grid;
		}

		// What each control and helper does, as the user (or the demo) uses it.
		private void Print()
		{
			job.SelectionChangeCommitted += delegate
			{
				GridListControl list = (GridListControl)job.ListControl;
				// List rows are SelectedIndex + 1 because row 0 holds the headings, so the first
				// item, index 0, reads row 1, column 2.
				description.Text = list.Grid[list.SelectedIndex + 1, 2].Text;
				Console.WriteLine("job {0} chosen: {1}; the description's tip: \"{2}\"", job.SelectedValue, description.Text, tips.ToolTipControl.GetToolTip(description));
			};
			securityId.SelectionChangeCommitted += delegate { Console.WriteLine("security ID {0} chosen", securityId.SelectedValue); };
			trade.TextChanged += delegate { Console.WriteLine("trade text: \"{0}\"", trade.Text); };
			month.SelectedIndexChanged += delegate { Console.WriteLine("month {0} ({1})", month.Text, month.SelectedValue); };
			foreach (ComboBoxExt1 combo in new ComboBoxExt1[] { job, securityId })
			{
				GridControl list = ((GridListControl)combo.ListControl).Grid;
				list.CellClick += delegate(object sender, GridCellClickEventArgs e)
				{
					// Only heading clicks (row 0) print; Rows then lists column 1 of every row,
					// showing the order after the click.
					if (e.RowIndex == 0)
						Console.WriteLine("heading \"{0}\" clicked: the list shows {1}", list.GetViewStyleInfo(0, e.ColIndex).Text, Rows(list));
				};
			}
			more.ExpandCollapseButtonClicked += delegate { Console.WriteLine("more cost codes {0}", more.ExpandedState ? "shown" : "hidden"); };
			load.Click += delegate
			{
				System.Data.DataTable jobs = null;
				// The work sleeps half a second and then fills jobs, and jobs is read only after
				// ShowDialog returns.
				WaitProgress.ShowDialog(delegate { Thread.Sleep(500); jobs = SharedDataHelpers.RetrieveDataTable(ws, null, Jobs, "Jobs"); }, "Loading jobs...");
				Console.WriteLine("jobs loaded through the service proxy into the working set: {0} rows", jobs.Rows.Count);
			};
			check.Click += delegate
			{
				// The files are checked in the company folder, and ReleaseFiles after the check
				// gives up the reservation.
				DataFileAccessibilityChecker checker = new DataFileAccessibilityChecker(PathRegistrar.ResolveUrl(ConstructionData.Folder), "", "", true);
				checker.AddDataFileToFileList("MASTER.JCM");
				checker.AddDataFileToFileList("MASTER.GLM");
				Console.WriteLine("MASTER.JCM and MASTER.GLM can be opened and are reserved: {0}", checker.EnsureFileListAccessibility());
				checker.ReleaseFiles();
			};
			delete.Click += delegate
			{
				using (MessageWithCheckBoxOption message = new MessageWithCheckBoxOption())
				{
					DialogResult answer = message.DisplayDialog(this, true, "Delete job " + job.Text + "?", "Don't ask me again", SystemIcons.Question, "Job costing");
					Console.WriteLine("delete job {0}: {1}, don't ask again: {2}", job.Text, answer, message.OptionChecked);
				}
			};
			save.Click += delegate
			{
				Hashtable values = new Hashtable();
				// The job text goes in as the @job parameter of the update rather than into the
				// command text.
				values["@job"] = job.Text;
				try
				{
					((ServiceProxy)ws.GetValue("ServiceProxy")).Execute("RAW_DB_COMMANDS:UPDATE JCM_MASTER_JOB SET JDESC = 'Closed' WHERE JOB = @job", values);
				}
				catch (Exception ex)
				{
					Console.WriteLine("save job {0}: refused (\"{1}\"); the standard exception handler shows data and security errors only, so the service proxy hands this one on", job.Text, ex.GetBaseException().Message);
				}
			};
			// Prints, then closes the form, which ends Application.Run in Main.
			close.Click += delegate { Console.WriteLine("closed (the job is {0})", job.Text.Length > 0 ? job.Text : "still empty"); Close(); };
			Shown += delegate { Console.WriteLine("the description replacer made the label \"{0}\"; the notes panel is {1} wide (at most 360)", costCodesLabel.Text, notes.Parent.Width); };
		}

		/// <summary>
		/// Collects column 1 of rows 1 through RowCount, joined by ", "; a grid with no rows gives
		/// an empty string.
		/// </summary>
		internal static string Rows(GridControl list)
		{
			List<string> rows = new List<string>();
			for (int row = 1; row <= list.RowCount; row++)
				rows.Add(list[row, 1].Text);
			return string.Join(", ", rows.ToArray());
		}
	}

	public static class Program
	{
		[STAThread]
		public static int Main(string[] args)
		{
			// The sample data is made before the folder is resolved and opened for the inserts
			// below.
			ConstructionData.Make();
			string folder = PathRegistrar.ResolveUrl(ConstructionData.Folder);
			IDataConnection con = Open(folder);
			// Insert takes the table name, then column and value pairs.
			Insert(con, "JCM_MASTER_JOB", "JOB", "03-002", "JDESC", "Springfield Community Hall and Library extension");
			Insert(con, "JCM_MASTER_JOB", "JOB", "02-014", "JDESC", "Riverside Clinic");
			Insert(con, "JCM_MASTER_COST_CODE", "PJOB", "03-002", "PHASE", "3-310", "PDESC", "Concrete");
			con.Close();
			AccountingConnectionInfo company = new AccountingConnectionInfo(folder);
			CurrentConnectionInfo.SetAccountingInfo(company);
			Console.WriteLine("the sample company with 3 jobs and 3 cost codes: {0}", folder);

			// The security IDs are the groups and users of Security.xml in the System Directory; the
			// form's agents read them as it is made, with the System Directory beside the program.
			RegistryKey general = Registry.LocalMachine.CreateSubKey(@"Software\Solvinor\General");
			// The previous value is kept so that finally can restore it; null means there was
			// none, and the value is then deleted instead.
			object systemDirectory = general.GetValue("System Directory");
			general.SetValue("System Directory", Path.Combine(Application.StartupPath, "System"));
			SharedControlsForm form;
			try
			{
				// Built inside try so the registry value is restored even if the constructor
				// throws.
				form = new SharedControlsForm(company);
				Console.WriteLine("security IDs read from {0}", Path.Combine((string)general.GetValue("System Directory"), "Security.xml"));
			}
			finally
			{
				if (systemDirectory == null)
					general.DeleteValue("System Directory");
				else
					general.SetValue("System Directory", systemDirectory);
				general.Close();
			}
			// The demo is hooked before Application.Run so that its timer starts on the form's
			// Shown event.
			if (Array.IndexOf(args, "--demo") >= 0)
				Demo.Run(form);
			Application.Run(form);
			return 0;
		}
	}
}
