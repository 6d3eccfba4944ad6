using System;
using System.Collections;
using System.IO;
using Sage.Business.AOF;
using Sage.Business.CRE.Tests;
using Sage.Configuration;
using Sage.Data.CRE;
using Sage.Windows.Forms.CRE;

namespace ArchiveWizardExample
{
	/// <summary>
	/// The COM client's part for the archive (move data) wizard: makes the sample company, then
	/// creates ArchiveWizard, sets its XML (two data types, each with a jobs page of this program's
	/// that supplies IMoveData and IReviewPage), the connection and the sizes, and shows it.
	/// "--no-journal-page" leaves out the log page: the journal then goes to the page's default file.
	/// </summary>
	public static class Program
	{
		[STAThread]
		public static int Main(string[] args)
		{
			bool journalPage = Array.IndexOf(args, "--no-journal-page") < 0;
			ConstructionData.Make();
			AccountingConnectionInfo company = new AccountingConnectionInfo(PathRegistrar.ResolveUrl(ConstructionData.Folder));
			CurrentConnectionInfo.SetAccountingInfo(company);
			Hashtable input = new Hashtable();
			input["@name"] = "ARCHIVE.JCM";
			input["@dictionary"] = "JCM";
			input["@fileCode"] = 2;
			new EntityService(company).Execute("Sage_Business_CRE_Entity_Commands:CreateFile", input);
			Directory.CreateDirectory(JobsPage.Folder);

			string element = "<Type Name='{0}'><Elements><CriteriaElements><Element ID='{1}' Assembly='ArchiveWizardExample.exe' Type='ArchiveWizardExample.{1}' Title='{2}'/></CriteriaElements></Elements></Type>";
			ArchiveWizard wizard = new ArchiveWizard();
			wizard.XML = "<ArchiveWizard><WelcomePage Description='This wizard moves closed jobs 03-* and their cost codes into an archive.'/>"
				+ "<JournalPage Display='" + (journalPage ? "true" : "false") + "'/><DataTypes>"
				+ string.Format(element, "Job", "CompanyJobsPage", "Jobs of the company")
				+ string.Format(element, "SQLite job", "FileJobsPage", "Jobs in jobs.db")
				+ "</DataTypes></ArchiveWizard>";
			wizard.SetCurrentConnection(company);
			wizard.SetClientSize(640, 440);
			wizard.SetMinimumSize(560, 400);
			int result = wizard.ShowDialog(IntPtr.Zero);
			Console.WriteLine("ShowDialog returned {0}", result);
			wizard.Dispose();
			return 0;
		}
	}
}
