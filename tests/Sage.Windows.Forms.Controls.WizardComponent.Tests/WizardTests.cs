/*
 * Tests the wizard component by hosting it in a FrameLayoutControl on a plain form and driving it
 * through its buttons and navigation tree. Open registers seven elements between BeginInit and
 * EndInit: 0 Start, 1 Name, 2 Detail A, 3 Detail B, 4 Skipped (inactive), 5 an untitled
 * CountingStep and 6 Done. Element and the assertions depend on those indexes. Click and ClickLink
 * pump the message loop after each action, so the page change has happened before the next
 * assertion. TearDown disposes the form and deletes any configuration folder a test made.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using NUnit.Framework;
using Sage.AOF;
using Sage.Windows.Forms.CommonLayoutControls;
using Sage.Windows.Forms.Controls.WizardComponent.GlobalEnums;
using Syncfusion.Windows.Forms.Tools;

namespace Sage.Windows.Forms.Controls.WizardComponent.Tests
{
	/// <summary>
	/// The wizard component on its own host (a form with a FrameLayoutControl), with this
	/// assembly's pages, made by the component from this assembly's file in tsPath://Shared (the
	/// test folder): Start; Name (refuses Next while empty); Detail A and B under "Details";
	/// Skipped (inactive); an invisible step; Done (refuses Finish while Refuse is set).
	/// </summary>
	[TestFixture]
	public class WizardTests
	{
		private Form _form;
		private WizardConfigurationComponent _wizard;
		/// <summary>
		/// Set only by the test that keeps the last page, so that TearDown deletes that folder.
		/// </summary>
		private string _configFolder;

		/// <summary>
		/// preview opens the wizard in preview mode; a configFolder with the abbreviation SETUP
		/// lets it keep and restore the last page; buttons set to false hides the frame's button
		/// area.
		/// </summary>
		private void Open(bool preview, string configFolder, bool buttons = true)
		{
			_form = new Form();
			_form.ClientSize = new Size(800, 520);
			FrameLayoutControl layout = new FrameLayoutControl();
			layout.Dock = DockStyle.Fill;
			layout.ShowFrameControlArea = buttons;
			_form.Controls.Add(layout);
			_wizard = new WizardConfigurationComponent();
			((ISupportInitialize)_wizard).BeginInit();
			_wizard.PreviewMode = preview;
			Page("Start", typeof(StartPage), "Start", null, ActiveElementEnum.Enable);
			Page("Name", typeof(NamePage), "Name", null, ActiveElementEnum.Enable);
			Page("Detail A", typeof(DetailPage), "Detail A", "Details", ActiveElementEnum.Enable);
			Page("Detail B", typeof(DetailPage), "Detail B", "Details", ActiveElementEnum.Enable);
			Page("Skipped", typeof(DetailPage), "Skipped", null, ActiveElementEnum.Inactive);
			// The untitled element without a link is a non-UI step at index 5; the tests expect it
			// to run as the wizard passes it and to get no navigation node.
			Page("", typeof(CountingStep), "", null, ActiveElementEnum.Enable);
			Page("Done", typeof(DonePage), "Done", null, ActiveElementEnum.Enable);
			if (configFolder != null)
			{
				_wizard.SetConfigurationFolderPath(configFolder);
				_wizard.SetWizardAbbreviation("SETUP");
			}
			_wizard.WizardHost = layout;
			_wizard.WorkingSetAsObjectReference = new WorkingSet();
			((ISupportInitialize)_wizard).EndInit();
			_form.Show();
			// Lets the messages from showing the form be handled before a test reads the wizard's
			// state.
			Application.DoEvents();
		}

		/// <summary>
		/// Describes one element by its class and the file name of this test assembly; a parentLink
		/// makes it a sub-level element grouped under that link text.
		/// </summary>
		private void Page(string title, Type page, string link, string parentLink, ActiveElementEnum active)
		{
			WizardElementProperties element = new WizardElementProperties();
			element.ElementTitle = title;
			element.ElementFullClassName = page.FullName;
			element.AssemblyName = Path.GetFileName(page.Assembly.Location);
			element.LinkText = link;
			element.SubLevelElement = parentLink != null;
			if (parentLink != null)
			{
				element.ParentLinkText = parentLink;
			}
			element.ActiveElement = active;
			_wizard.ElementPropertyCollection.Add(element);
		}

		private void Close()
		{
			if (_form != null)
			{
				_form.Dispose();
				_form = null;
			}
		}

		[TearDown]
		public void Remove()
		{
			Close();
			if (_configFolder != null && Directory.Exists(_configFolder))
			{
				Directory.Delete(_configFolder, true);
			}
		}

		/// <summary>
		/// The object behind the element at index, in Open's order: 1 is the NamePage, 5 the
		/// CountingStep and 6 the DonePage.
		/// </summary>
		private T Element<T>(int index)
		{
			return (T)_wizard.ElementPropertyCollection[index].ElementObject();
		}

		private string Title
		{
			get { return _wizard.ContentDescription.ContentTitle; }
		}

		private static void Click(Button button)
		{
			button.PerformClick();
			Application.DoEvents();
		}

		/// <summary>
		/// Clicks a node of the navigation bar's tree as the mouse does.
		/// </summary>
		private void ClickLink(string text)
		{
			// Searches only top-level nodes, and the last match wins, so a sub-level page such as
			// Detail A cannot be clicked this way; an unknown text leaves node null.
			TreeViewAdv tree = Find<TreeViewAdv>(_wizard.NavigationBar);
			TreeNodeAdv node = null;
			foreach (TreeNodeAdv root in tree.Nodes)
			{
				if (root.Text == text)
				{
					node = root;
				}
			}
			Rectangle bounds = node.Bounds;
			// Aims two pixels inside the node's left edge at half its height, then raises the
			// tree's protected mouse-down and click handlers in that order.
			MouseEventArgs mouse = new MouseEventArgs(MouseButtons.Left, 1, bounds.X + 2, bounds.Y + bounds.Height / 2, 0);
			Raise(tree, "OnMouseDown", mouse);
			Raise(tree, "OnClick", mouse);
			Application.DoEvents();
		}

		private static void Raise(Control control, string method, EventArgs e)
		{
			// OnClick is looked up with an EventArgs parameter and any other handler with
			// MouseEventArgs, so reflection finds the exact overload; the same MouseEventArgs is
			// passed to both.
			control.GetType().GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic, null, new Type[] { e is MouseEventArgs && method != "OnClick" ? typeof(MouseEventArgs) : typeof(EventArgs) }, null).Invoke(control, new object[] { e });
		}

		private static T Find<T>(Control parent) where T : Control
		{
			foreach (Control child in parent.Controls)
			{
				// Depth-first, returning the first control of type T whether it is visible or not.
				T found = child as T ?? Find<T>(child);
				if (found != null)
				{
					return found;
				}
			}
			return null;
		}

		[Test]
		public void ButtonsAndLinksGoThroughThePagesThatMayBeLeft()
		{
			Open(false, null);
			int refusals = 0, finished = 0;
			_wizard.OnDeactivationFailed += delegate { refusals++; };
			_wizard.FinishClicked += delegate { finished++; };
			WizardCommandButtonsFrame buttons = _wizard.FrameControls;
			Assert.AreEqual("Start", Title);
			Assert.IsFalse(buttons.BackButtonContainer.Enabled);

			// The first Next leaves Start; the second is refused by the NamePage while its text is
			// empty, leaving index 1 and one refusal.
			Click(buttons.NextButton);
			Click(buttons.NextButton);
			Assert.AreEqual(new object[] { "Name", 1, 1 }, new object[] { Title, _wizard.CurrentElementIndex, refusals }, "an empty name refuses Next");
			// A link forward is refused the same way and counts a second refusal.
			ClickLink("Done");
			Assert.AreEqual(new object[] { "Name", 2 }, new object[] { Title, refusals }, "and a link forward");

			Element<NamePage>(1).Text = "Acme";
			Click(buttons.NextButton);
			Assert.AreEqual("Detail A", Title);
			ClickLink("Start");
			Assert.AreEqual("Start", Title);
			// Start, Name, Detail A, Detail B, then Done: the fourth Next passes over the inactive
			// Skipped and runs CountingStep once, landing on index 6.
			Click(buttons.NextButton);
			Click(buttons.NextButton);
			Click(buttons.NextButton);
			Click(buttons.NextButton);
			Assert.AreEqual(new object[] { "Done", 6, 1 }, new object[] { Title, _wizard.CurrentElementIndex, Element<CountingStep>(5).Passes },
				"the inactive page is passed over, the invisible step run on the way");
			Assert.AreEqual(new object[] { false, true }, new object[] { buttons.NextButtonContainer.Enabled, buttons.FinishButtonContainer.Enabled });

			// Back lands on Detail B. After the Next back to Done and the Finish, the step has run
			// twice in all.
			Click(buttons.BackButton);
			Assert.AreEqual("Detail B", Title, "Back passes the step and the inactive page");
			Click(buttons.NextButton);
			// Refuse blocks only the OnFinish deactivation, so FinishClicked does not fire until
			// the flag is cleared.
			Element<DonePage>(6).Refuse = true;
			Click(buttons.FinishButton);
			Assert.AreEqual(0, finished, "the page refuses to close");
			Element<DonePage>(6).Refuse = false;
			Click(buttons.FinishButton);
			Assert.AreEqual(new object[] { 1, 2 }, new object[] { finished, Element<CountingStep>(5).Passes });
		}

		[Test]
		public void NavigationBarGroupsSubLevelLinksAndDisablesInactiveOnes()
		{
			Open(false, null);
			TreeViewAdv tree = Find<TreeViewAdv>(_wizard.NavigationBar);
			string[] roots = new string[tree.Nodes.Count];
			for (int i = 0; i < roots.Length; i++)
			{
				roots[i] = tree.Nodes[i].Text;
			}
			// The sub-level pages sit under a Details node instead of at the top level; the
			// inactive Skipped still gets a node.
			Assert.AreEqual(new string[] { "Start", "Name", "Details", "Skipped", "Done" }, roots);
			Assert.AreEqual(new string[] { "Detail A", "Detail B" }, new string[] { tree.Nodes[2].Nodes[0].Text, tree.Nodes[2].Nodes[1].Text });

			// Making Detail B inactive after the wizard is open disables its node straight away.
			_wizard.ElementPropertyCollection[3].ActiveElement = ActiveElementEnum.Inactive;
			Assert.IsFalse(((TreeNodeAdv)tree.Nodes[2].Nodes[1]).Enabled);
		}

		[Test]
		public void BackWithNoEnabledPageBeforeStaysOnThePage()
		{
			Open(false, null);
			Element<NamePage>(1).Text = "Acme";
			Click(_wizard.FrameControls.NextButton);
			Click(_wizard.FrameControls.NextButton);
			// At Detail A (index 2), both pages before it become inactive; Back finds no page,
			// stays put, and leaves the Back button enabled.
			_wizard.ElementPropertyCollection[0].ActiveElement = ActiveElementEnum.Inactive;
			_wizard.ElementPropertyCollection[1].ActiveElement = ActiveElementEnum.Inactive;
			Click(_wizard.FrameControls.BackButton);
			Assert.AreEqual(new object[] { "Detail A", 2, true }, new object[] { Title, _wizard.CurrentElementIndex, _wizard.FrameControls.BackButtonContainer.Enabled });
		}

		[Test]
		public void AHostWithoutTheButtonFrameFollowsLinksAndCloses()
		{
			// Without the button frame the links still move the wizard, and CanClose allows it to
			// close.
			Open(false, null, false);
			ClickLink("Name");
			Assert.AreEqual(new object[] { "Name", 1 }, new object[] { Title, _wizard.CurrentElementIndex });
			Assert.IsTrue(_wizard.CanClose());
		}

		[Test]
		public void ElementsAreEnumeratedAndCopied()
		{
			// The collection enumerates and copies its elements in the order they were added.
			WizardElementPropertiesCollection elements = new WizardElementPropertiesCollection();
			WizardElementProperties start = new WizardElementProperties();
			WizardElementProperties done = new WizardElementProperties();
			elements.Add(start);
			elements.Add(done);
			ArrayList seen = new ArrayList();
			foreach (WizardElementProperties element in elements)
			{
				seen.Add(element);
			}
			WizardElementProperties[] copy = new WizardElementProperties[2];
			elements.CopyTo(copy, 0);
			Assert.AreEqual(new object[] { start, done }, seen.ToArray());
			Assert.AreEqual(new object[] { start, done }, copy);
		}

		[Test]
		public void LastPageIsKeptForTheUserUnlessPreviewing()
		{
			// A new folder for each run, kept in _configFolder so TearDown can remove it.
			_configFolder = Path.Combine(Path.GetTempPath(), "wizard-" + Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(_configFolder);
			Open(false, _configFolder);
			Element<NamePage>(1).Text = "Acme";
			Click(_wizard.FrameControls.NextButton);
			Click(_wizard.FrameControls.NextButton);
			// After Cancel at Detail A, a normal reopen on the same folder resumes there, while a
			// preview ignores it and starts at Start.
			Click(_wizard.FrameControls.CancelButton);
			Close();

			Open(false, _configFolder);
			Assert.AreEqual("Detail A", Title);
			Close();

			Open(true, _configFolder);
			Assert.AreEqual("Start", Title, "a preview starts at the first page");
			WizardCommandButtonsFrame buttons = _wizard.FrameControls;
			// In preview, Close shows where Cancel would be, Finish is disabled, and the page
			// itself is disabled.
			Assert.AreEqual(new object[] { true, false, false, false }, new object[] { buttons.CloseButtonContainer.Visible,
				buttons.CancelButtonContainer.Visible, buttons.FinishButtonContainer.Enabled, Element<StartPage>(0).Enabled });
		}

		[Test]
		public void NextWithNoEnabledPageAfterStaysOnThePage()
		{
			Open(false, null);
			Element<NamePage>(1).Text = "Acme";
			Click(_wizard.FrameControls.NextButton);
			Click(_wizard.FrameControls.NextButton);
			// From Detail A, Detail B and Done become inactive, leaving only the inactive Skipped
			// and the non-UI step after it; Next finds no page and stays at index 2.
			_wizard.ElementPropertyCollection[3].ActiveElement = ActiveElementEnum.Inactive;
			_wizard.ElementPropertyCollection[6].ActiveElement = ActiveElementEnum.Inactive;
			Click(_wizard.FrameControls.NextButton);
			Assert.AreEqual(new object[] { "Detail A", 2 }, new object[] { Title, _wizard.CurrentElementIndex });
		}
	}

	public class StartPage : UIElementsBase
	{
		public StartPage(object workingSet) : base(workingSet)
		{
		}
	}

	public class NamePage : UIElementsBase
	{
		public NamePage(object workingSet) : base(workingSet)
		{
		}

		public override bool OnElementDeactivate(ElementDeactivationDirection direction)
		{
			// Refuses only a move to the next page while Text is empty; every other direction is
			// allowed.
			return direction != ElementDeactivationDirection.ToNext || Text.Length > 0;
		}
	}

	public class DetailPage : UIElementsBase
	{
		public DetailPage(object workingSet) : base(workingSet)
		{
		}
	}

	public class CountingStep : NonUIElementsBase
	{
		/// <summary>
		/// Counts the wizard's activations of the step; returning true lets the wizard carry on.
		/// </summary>
		public int Passes;

		public CountingStep(object workingSet) : base(workingSet)
		{
		}

		public override bool OnElementActivate()
		{
			Passes++;
			return true;
		}
	}

	public class DonePage : UIElementsBase
	{
		/// <summary>
		/// While set, only Finish is refused; Back and other directions still leave the page.
		/// </summary>
		public bool Refuse;

		public DonePage(object workingSet) : base(workingSet)
		{
		}

		public override bool OnElementDeactivate(ElementDeactivationDirection direction)
		{
			return !(Refuse && direction == ElementDeactivationDirection.OnFinish);
		}
	}
}
