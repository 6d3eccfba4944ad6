/*
 * Each test builds its own controls and drives them the way a user would. Tip and access-key tests
 * show a form and work through X11 pointer moves or through WM_SYSCHAR messages passed to
 * PreProcessMessage. The tip test reads the private _tipWindow field by reflection, so renaming
 * that field breaks it. The month test switches the thread to fr-FR and puts the old culture back
 * in a finally block. The panel test needs no form at all.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.Threading;
using System.Windows.Forms;
using NUnit.Framework;
using Sage.Windows.Forms.AOF.Tests;

namespace Sage.Windows.Forms.Shared.Tests
{
	/// <summary>
	/// The data-entry tip, the super target button, the panel and month extenders at work on forms
	/// under Xvfb.
	/// </summary>
	[TestFixture]
	public class ExtenderTests
	{
		[Test]
		public void TheTipShowsWhileThePointerRestsOnItsIconAndGoesAsItLeaves()
		{
			Form form = new Form();
			form.StartPosition = FormStartPosition.Manual;
			form.Location = new Point(40, 40);
			TextBox job = new TextBox();
			DataEntryTipControl tip = new DataEntryTipControl();
			// The job box has not been laid out yet, so this places the tip 10 pixels past the
			// box's default right edge.
			tip.Location = new Point(job.Right + 10, 0);
			tip.SetHoverTipText("Type the job's number as 03-001.");
			form.Controls.Add(job);
			form.Controls.Add(tip);
			form.Show();
			try
			{
				// The native tip window sits in a private field, and reflection is the only way
				// this test can read its visibility and text.
				Interop.HoverTool.ToolTipClass window = (Interop.HoverTool.ToolTipClass)typeof(DataEntryTipControl).GetField("_tipWindow", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(tip);
				// The point (16, 17) in tip coordinates is meant to land on the tip's icon.
				X11.MovePointer(tip.PointToScreen(new Point(16, 17)));
				// IsVisible reports 1 or 0 rather than a bool.
				Assert.IsTrue(X11.Pump(delegate { return window.IsVisible() == 1; }, 3));
				Assert.AreEqual("Type the job's number as 03-001.", window.Tip);
				// A predicate that never holds makes the pump run messages for the whole span of
				// 1, giving the tip time to hide if it was going to.
				X11.Pump(delegate { return false; }, 1);
				Assert.AreEqual(1, window.IsVisible(), "the tip stays while the pointer rests on the icon");
				// The pointer moves to the form's lower-left corner, well away from the tip.
				X11.MovePointer(form.PointToScreen(new Point(5, form.ClientSize.Height - 5)));
				Assert.IsTrue(X11.Pump(delegate { return window.IsVisible() == 0; }, 3));
			}
			finally
			{
				// Closing in finally keeps a failed assert from leaving the form on screen for the
				// next test.
				form.Close();
			}
		}

		[Test]
		public void TheSuperTargetButtonTakesFocusAndClicksOnItsAccessKeyPastAnEmptyRequiredField()
		{
			Form form = new Form();
			TextBox job = new TextBox();
			SuperTargetButton close = new SuperTargetButton();
			close.Text = "&Close";
			close.Top = 40;
			form.Controls.Add(job);
			form.Controls.Add(close);
			RequiredControlEntryExtender required = new RequiredControlEntryExtender();
			required.SetRequired(job, true);
			// Close is the only control listed here as one that may take focus while the required
			// job box is still empty.
			required.SuperTargetControls = new Control[] { close };
			required.SetHostControl(form);
			bool clickedWithFocus = false;
			close.Click += delegate { clickedWithFocus = close.Focused; };
			string message = null;
			// Every 200 ms the timer looks for Mono's message box, keeps its text and closes it,
			// so a required-field message is recorded instead of blocking the test.
			System.Windows.Forms.Timer messages = new System.Windows.Forms.Timer();
			messages.Interval = 200;
			messages.Tick += delegate
			{
				foreach (Form open in Application.OpenForms)
					if (open.GetType().Name == "MessageBoxForm") { message = open.Text; open.Close(); return; }
			};
			messages.Start();
			form.Show();
			try
			{
				job.Focus();
				// Alt+C reaches a control as WM_SYSCHAR carrying the lower-case letter;
				// PreProcessMessage returns true once the access key has been handled.
				Message altC = Message.Create(job.Handle, 0x0106 /* WM_SYSCHAR */, (IntPtr)'c', IntPtr.Zero);
				Assert.IsTrue(job.PreProcessMessage(ref altC));
				Assert.IsNull(message, "no required-field message");
				// The click handler records whether Close already had focus at the moment it was
				// clicked.
				Assert.IsTrue(clickedWithFocus);
			}
			finally
			{
				// The timer is stopped before disposing so it cannot tick against a form that is
				// already gone.
				messages.Stop();
				form.Dispose();
			}
		}

		[Test]
		public void AnotherButtonsAccessKeyLeavesTheSuperTargetButtonAlone()
		{
			Form form = new Form();
			TextBox job = new TextBox();
			SuperTargetButton close = new SuperTargetButton();
			close.Text = "&Close";
			close.Top = 40;
			Button save = new Button();
			save.Text = "&Save";
			save.Top = 80;
			form.Controls.AddRange(new Control[] { job, close, save });
			int saved = 0;
			save.Click += delegate { saved++; };
			form.Show();
			try
			{
				job.Focus();
				Message altS = Message.Create(job.Handle, 0x0106 /* WM_SYSCHAR */, (IntPtr)'s', IntPtr.Zero);
				job.PreProcessMessage(ref altS);
				// Alt+S must click Save exactly once and must not move focus to the super target
				// button; both facts are checked in a single assert.
				Assert.AreEqual(new object[] { 1, false }, new object[] { saved, close.Focused });
			}
			finally
			{
				form.Dispose();
			}
		}

		[Test]
		public void AnEmptyRequiredFieldFailsEveryCheckAndLosesItsTintOnceNotRequired()
		{
			Form form = new Form();
			TextBox job = new TextBox();
			form.Controls.Add(job);
			Color untinted = job.BackColor;
			RequiredControlEntryExtender required = new RequiredControlEntryExtender();
			required.SetRequired(job, true);
			// Calling it a second time shows that the first failed check does not clear the empty
			// box's state.
			Assert.IsFalse(required.ValidateAllControls());
			Assert.IsFalse(required.ValidateAllControls(), "the job is still empty");
			required.SetRequired(job, false);
			// Once the box is no longer required, it goes back to the colour it had before
			// SetRequired.
			Assert.AreEqual(untinted, job.BackColor);
			form.Dispose();
		}

		[Test]
		public void APanelFollowsItsParentsWidthUpToItsMaxWidth()
		{
			Panel host = new Panel();
			host.Width = 600;
			Panel panel = new Panel();
			PanelExtender extender = new PanelExtender();
			extender.SetMaxWidth(panel, 400);
			host.Controls.Add(panel);
			// The host is 600 wide, so the panel is capped at its maximum of 400.
			Assert.AreEqual(400, panel.Width);
			host.Width = 300;
			Assert.AreEqual(300, panel.Width);
			host.AutoScrollMinSize = new Size(350, 0);
			// The host's scrollable area (350) is wider than its width (300), and the panel
			// follows the wider of the two.
			Assert.AreEqual(350, panel.Width, "as wide as the parent's scrolled area");
			host.Width = 700;
			// At 700 the cap of 400 holds again.
			Assert.AreEqual(400, panel.Width);
		}

		[Test]
		public void AMonthComboListsTheTwelveMonthsOfTheCultureWithTheirNumbers()
		{
			// The culture is saved here and restored in finally, so later tests on this thread do
			// not run under fr-FR.
			CultureInfo culture = Thread.CurrentThread.CurrentCulture;
			Thread.CurrentThread.CurrentCulture = new CultureInfo("fr-FR");
			try
			{
				Form form = new Form();
				ComboBox months = new ComboBox();
				months.DropDownStyle = ComboBoxStyle.DropDownList;
				form.Controls.Add(months);
				new MonthComboBoxExtender().SetPopulateMonth(months, true);
				Assert.AreEqual(12, months.Items.Count);
				// Index 2 is the third item: mars, whose value is 3, one more than its index.
				months.SelectedIndex = 2;
				Assert.AreEqual("mars", months.Text);
				// The value is a boxed ushort, so the expected value has to be a ushort as well; a
				// boxed int 3 would not compare equal.
				Assert.AreEqual((ushort)3, months.SelectedValue);
				months.SelectedIndex = 11;
				Assert.AreEqual("décembre", months.Text);
				form.Dispose();
			}
			finally
			{
				Thread.CurrentThread.CurrentCulture = culture;
			}
		}
	}
}
