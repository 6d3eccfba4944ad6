/*
 * A single long test walks the controls in turn, reusing one WindowStatePersistForm as the host
 * for every control after it. Modal dialogs are answered from inside their own message loops by
 * the Later helper, which runs an action from a WinForms timer after 300 ms. The test records
 * exceptions from event handlers through Application.ThreadException and checks them after the
 * first Show and after the page loads. The second test checks that a worker's exception comes back
 * out of WaitProgress.ShowDialog.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using NUnit.Framework;
using Sage.Business.Shared;

namespace Sage.Windows.Forms.Shared.Tests
{
	/// <summary>
	/// The shared controls on forms under Xvfb: the wait dialog running a worker, the message with
	/// its check box, a form that keeps its place, the collapsable container, the required-entry
	/// and button-size extenders, the on-screen text as rich text and as a page.
	/// </summary>
	[TestFixture]
	public class SharedControlsTests
	{
		[Test]
		public void ControlsDoTheirWork()
		{
			object[] seen = null;
			// ShowDialog returns only once the worker has run, so seen already holds the
			// parameters the worker was given; the sleep keeps the dialog up for a while.
			WaitProgress.ShowDialog(delegate(object sender, WorkerEventArgs e) { Thread.Sleep(300); seen = e.Parameters; }, new object[] { "jobs", 3 }, "Working...");
			Assert.AreEqual(new object[] { "jobs", 3 }, seen);

			MessageWithCheckBoxOption message = new MessageWithCheckBoxOption();
			// This runs inside DisplayDialog's modal loop, ticks the check box and clicks Yes by
			// control name, so the dialog closes with Yes and OptionChecked set.
			Later(delegate { ((CheckBox)message.Controls.Find("chkOption", true)[0]).Checked = true; ((Button)message.Controls.Find("btnYes", true)[0]).PerformClick(); });
			Assert.AreEqual(DialogResult.Yes, message.DisplayDialog(null, true, "Delete the job?", "Don't ask again", SystemIcons.Question, "Jobs"));
			Assert.IsTrue(message.OptionChecked);

			Exception thrown = null;
			// Errors raised in event handlers, such as during Show, are kept in thrown instead of
			// going to the default handler.
			Application.ThreadException += delegate(object o, System.Threading.ThreadExceptionEventArgs e) { thrown = e.Exception; };
			// A unique name means no position stored by an earlier run applies, so the first Show
			// meets an empty store.
			string name = "PersistTest" + Guid.NewGuid().ToString("N");
			Form form = new WindowStatePersistForm();
			form.Name = name;
			form.StartPosition = FormStartPosition.Manual;
			form.Show();
			Assert.IsNull(thrown, "first Show on a fresh store: " + thrown);
			form.Location = new Point(123, 77);
			form.Close();
			form = new WindowStatePersistForm();
			form.Name = name;
			form.StartPosition = FormStartPosition.Manual;
			form.Show();
			// The second form, with the same name, must open where the first one was closed.
			Assert.AreEqual(new Point(123, 77), form.Location);

			CollapsableContainerControl container = new CollapsableContainerControl();
			container.SetControlInContainer(new TextBox());
			form.Controls.Add(container);
			container.ExpandedState = true;
			int expanded = container.Height;
			container.ExpandedState = false;
			Assert.Less(container.Height, expanded);
			TextBox job = new TextBox();
			Button save = new Button();
			save.Width = 40;
			form.Controls.Add(job);
			form.Controls.Add(save);
			RequiredControlEntryExtender required = new RequiredControlEntryExtender();
			required.SetRequired(job, true);
			// The tint is applied as soon as the box is made required, while the box is still
			// empty.
			Assert.AreEqual(required.RequiredTintingColor, job.BackColor);
			job.Text = "03-001";
			AdjustButtonSizeExtender adjust = new AdjustButtonSizeExtender();
			adjust.SetAdjustSize(save, true);
			save.Text = "Save the job and close the window";
			// Once it is set to adjust its size, the button grows past 40 to fit the longer text.
			Assert.Greater(save.Width, 40);

			OnScreenTextControl text = new OnScreenTextControl();
			form.Controls.Add(text);
			text.StaticTextSource = "Type the job's number.";
			Assert.AreEqual("Type the job's number.", text.Controls.Find("rtcOnScreenText", true)[0].Text);
			// GetTempFileName creates a file; appending .html gives a separate path, which
			// WriteAllText then creates.
			string page = System.IO.Path.GetTempFileName() + ".html";
			System.IO.File.WriteAllText(page, "<html><body>Closed jobs only</body></html>");
			text.BrowserMode = true;
			text.SetHtmlFileSource(page);
			// The browser loads the page asynchronously, so messages are pumped five times at 50
			// ms intervals before it is read.
			for (int i = 0; i < 5; i++) { Application.DoEvents(); Thread.Sleep(50); }
			Assert.IsNull(thrown, thrown == null ? "" : thrown.ToString());
			AxSHDocVw.AxWebBrowser browser = text.Controls.Find("pnlRichTextCtrlHost", true)[0].Controls.OfType<AxSHDocVw.AxWebBrowser>().First();
			StringAssert.Contains("Closed jobs only", ((mshtml.IHTMLDocument2)browser.Document).body.innerHTML);
			form.Close();
		}

		[Test]
		public void AWorkersExceptionComesBackAsAWaitProgressException()
		{
			// An exception thrown in the worker comes back as a WaitProgressException with the
			// same message.
			WaitProgressException e = Assert.Throws<WaitProgressException>(delegate { WaitProgress.ShowDialog(delegate { throw new InvalidOperationException("no jobs file"); }, "Working..."); });
			Assert.AreEqual("no jobs file", e.Message);
		}

		private static void Later(MethodInvoker action)
		{
			System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer();
			timer.Interval = 300;
			// The timer stops itself before running the action, so the action runs once.
			timer.Tick += delegate { timer.Stop(); action(); };
			timer.Start();
		}
	}
}
