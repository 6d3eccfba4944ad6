/*
 * A form hosts a FrameLayoutControl, lists the wizard's elements in a
 * WizardConfigurationComponent, and hands it the host and one WorkingSet. Each element names its
 * page class by full name and assembly file, not by instance. The pages exchange settings through
 * that working set: Company, Fiscal year and Sales tax store their values when they are left,
 * SummaryStep combines them when it is activated, and FinishPage and the FinishClicked handler
 * read the result. The component's events are printed, and Finish or Cancel closes the form. Demo
 * drives the same buttons from a timer once the form is shown.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Sage.AOF;
using Sage.Windows.Forms;
using Sage.Windows.Forms.CommonLayoutControls;
using Sage.Windows.Forms.Controls.WizardComponent;
using Sage.Windows.Forms.Controls.WizardComponent.GlobalEnums;

namespace WizardComponent
{
    /// <summary>
    /// A company setup wizard on its own host: a form holding a FrameLayoutControl that a
    /// WizardConfigurationComponent fills with its navigation bar, content description, pages and
    /// command buttons. The pages (this program's classes, made by the component from
    /// WizardComponent.exe in tsPath://Shared) share a working set: Welcome; Company, which refuses
    /// Next until a name is entered; Fiscal year and Sales tax under "Options"; Payroll, inactive
    /// (its link disabled, passed over); an invisible step that makes the summary; Finish. The
    /// program prints each page it comes to, each refusal and the summary at Finish. With --demo
    /// it clicks the buttons and enters the name itself.
    /// </summary>
    class SetupForm : Form
    {
        internal readonly WizardConfigurationComponent wizard = new WizardConfigurationComponent();
        internal readonly WorkingSet workingSet = new WorkingSet();

        public SetupForm()
        {
            Text = "Company setup";
            ClientSize = new Size(800, 520);
            FrameLayoutControl layout = new FrameLayoutControl();
            layout.Dock = DockStyle.Fill;
            layout.ShowStatusBarArea = false;
            Controls.Add(layout);

            ((ISupportInitialize)wizard).BeginInit();
            wizard.ApplicationTitle = "Company setup";
            wizard.AlwaysShowFirstPage = true;
            // The order of these calls is the order of ElementPropertyCollection, so Welcome is
            // index 0 and Company index 1, the index Demo uses to reach the company page.
            Page("Welcome", typeof(WelcomePage), "Welcome", null, ActiveElementEnum.Enable);
            Page("Company", typeof(CompanyPage), "Company", null, ActiveElementEnum.Enable);
            Page("Fiscal year", typeof(FiscalYearPage), "Fiscal year", "Options", ActiveElementEnum.Enable);
            Page("Sales tax", typeof(TaxPage), "Sales tax", "Options", ActiveElementEnum.Enable);
            Page("Payroll", typeof(PayrollPage), "Payroll", null, ActiveElementEnum.Inactive);
            // The invisible step has no title and no link text; its class derives from
            // NonUIElementsBase instead of a page.
            Page("", typeof(SummaryStep), "", null, ActiveElementEnum.Enable);
            Page("Finish", typeof(FinishPage), "Finish", null, ActiveElementEnum.Enable);
            wizard.WizardHost = layout;
            wizard.WorkingSetAsObjectReference = workingSet;
            // The index is the element's position in ElementPropertyCollection: for example, 6
            // prints "Finish".
            wizard.ElementActivated += delegate(int index) { Console.WriteLine("page {0}: {1}", index, wizard.ElementPropertyCollection[index].ElementTitle); };
            wizard.OnDeactivationFailed += delegate(int index) { Console.WriteLine("page {0} refused to be left", index); };
            // The summary is read through FinishPage.Summary, so a run that never passed the
            // summary step prints its fallback text.
            wizard.FinishClicked += delegate { Console.WriteLine("Finish: " + FinishPage.Summary(workingSet)); Close(); };
            wizard.CancelClicked += delegate { Console.WriteLine("Cancel"); Close(); };
            wizard.HelpClicked += delegate { Console.WriteLine("Help on " + wizard.ContentDescription.ContentTitle); };
            ((ISupportInitialize)wizard).EndInit();
        }

        /// <summary>
        /// Adds one element description; SubLevelElement is true only when a parent link is given,
        /// as for Fiscal year and Sales tax under "Options".
        /// </summary>
        private void Page(string title, Type page, string link, string parentLink, ActiveElementEnum active)
        {
            WizardElementProperties element = new WizardElementProperties();
            element.ElementTitle = title;
            element.ElementFullClassName = page.FullName;
            // Only the file name of the page's assembly is stored, not its full path.
            element.AssemblyName = Path.GetFileName(page.Assembly.Location);
            element.LinkText = link;
            element.SubLevelElement = parentLink != null;
            if (parentLink != null)
            {
                element.ParentLinkText = parentLink;
            }
            element.ActiveElement = active;
            wizard.ElementPropertyCollection.Add(element);
        }

        /// <summary>
        /// The wizard is a field, not a child control, so it is disposed here along with the form.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                wizard.Dispose();
            }
            base.Dispose(disposing);
        }

        [STAThread]
        static void Main(string[] args)
        {
            Application.EnableVisualStyles();
            SetupForm form = new SetupForm();
            // "--demo" is found in any position among the arguments.
            if (Array.IndexOf(args, "--demo") >= 0)
            {
                // Demo starts on Shown, after the form and its buttons are on screen.
                form.Shown += delegate { Demo(form); };
            }
            Application.Run(form);
        }

        /// <summary>
        /// Next (refused, no name), the name, Next through the pages, Back, Next, Finish; a
        /// second apart.
        /// </summary>
        static void Demo(SetupForm form)
        {
            WizardCommandButtonsFrame buttons = form.wizard.FrameControls;
            // One step per tick: step 1 moves from Welcome to Company, step 2 is refused because
            // the name is still empty, and step 3 sets the name through the page object at index
            // 1.
            Action[] steps =
            {
                delegate { buttons.NextButton.PerformClick(); },
                delegate { buttons.NextButton.PerformClick(); },
                delegate { ((CompanyPage)form.wizard.ElementPropertyCollection[1].ElementObject()).CompanyName = "Acme Builders"; },
                delegate { buttons.NextButton.PerformClick(); },
                delegate { buttons.NextButton.PerformClick(); },
                delegate { buttons.BackButton.PerformClick(); },
                delegate { buttons.NextButton.PerformClick(); },
                delegate { buttons.NextButton.PerformClick(); },
                delegate { buttons.FinishButton.PerformClick(); },
            };
            int step = 0;
            Timer timer = new Timer();
            timer.Interval = 1000;
            timer.Tick += delegate
            {
                // The timer stops after the last step or once the form is disposed, which happens
                // when Finish or Cancel closes it.
                if (step < steps.Length && !form.IsDisposed)
                {
                    steps[step++]();
                }
                else
                {
                    timer.Stop();
                }
            };
            timer.Start();
        }
    }

    /// <summary>
    /// A page of text.
    /// </summary>
    public class TextPage : UIElementsBase
    {
        /// <summary>
        /// Protected, so derived pages can relabel, resize and recolor the label.
        /// </summary>
        protected readonly Label text = new Label();

        public TextPage(object workingSet, string description, string body) : base(workingSet)
        {
            Description = description;
            text.Text = body;
            text.Dock = DockStyle.Top;
            text.Height = 60;
            Controls.Add(text);
        }
    }

    public class WelcomePage : TextPage, IElementTitle
    {
        public WelcomePage(object workingSet)
            : base(workingSet, "This wizard sets up a company in a few steps.", "Click Next to begin. The steps on the left show where you are; click one to go there.")
        {
            Title = "Welcome to company setup";
        }

        public string Title { get; set; }
    }

    /// <summary>
    /// The company's name; Next is refused while it is empty.
    /// </summary>
    public class CompanyPage : TextPage
    {
        private readonly TextBox name = new TextBox();

        public CompanyPage(object workingSet) : base(workingSet, "Enter the name of the company.", "Company name:")
        {
            // The label is cut to one line so the input sits right below it.
            text.Height = 20;
            name.Dock = DockStyle.Top;
            Controls.Add(name);
            // With DockStyle.Top, controls nearer the front of the z-order dock after the others,
            // so bringing the box to the front places it under the label instead of above it.
            name.BringToFront();
            name.TextChanged += delegate { IsDirty = true; };
        }

        public string CompanyName
        {
            get { return name.Text; }
            set { name.Text = value; }
        }

        /// <summary>
        /// Only Next is refused; Back leaves even with an empty name and stores the empty trimmed
        /// text.
        /// </summary>
        public override bool OnElementDeactivate(ElementDeactivationDirection direction)
        {
            if (direction == ElementDeactivationDirection.ToNext && name.Text.Trim().Length == 0)
            {
                // The label is turned into a red hint, and returning false keeps the wizard on
                // this page.
                text.Text = "Company name (required):";
                text.ForeColor = Color.Firebrick;
                return false;
            }
            // The trimmed name is stored: "  Acme " becomes "Acme".
            WorkingSetReference().SetValue("CompanyName", name.Text.Trim());
            return true;
        }
    }

    public class FiscalYearPage : TextPage
    {
        private readonly ComboBox month = new ComboBox();

        public FiscalYearPage(object workingSet) : base(workingSet, "Choose the first month of the fiscal year.", "First month:")
        {
            text.Height = 20;
            // DropDownList plus SelectedIndex 0 means the stored text is always one of the four
            // listed months.
            month.DropDownStyle = ComboBoxStyle.DropDownList;
            month.Items.AddRange(new object[] { "January", "April", "July", "October" });
            month.SelectedIndex = 0;
            month.Dock = DockStyle.Top;
            Controls.Add(month);
            month.BringToFront();
        }

        public override bool OnElementDeactivate(ElementDeactivationDirection direction)
        {
            WorkingSetReference().SetValue("FiscalYearStart", month.Text);
            return true;
        }
    }

    public class TaxPage : TextPage
    {
        private readonly CheckBox tax = new CheckBox();

        public TaxPage(object workingSet) : base(workingSet, "Say whether the company charges sales tax.", "")
        {
            tax.Text = "Charge sales tax";
            tax.Dock = DockStyle.Top;
            Controls.Add(tax);
        }

        public override bool OnElementDeactivate(ElementDeactivationDirection direction)
        {
            // Stored as a bool, which SummaryStep compares with true.Equals.
            WorkingSetReference().SetValue("SalesTax", tax.Checked);
            return true;
        }
    }

    public class PayrollPage : TextPage
    {
        public PayrollPage(object workingSet) : base(workingSet, "Payroll settings.", "Payroll is not set up in this company.")
        {
        }
    }

    /// <summary>
    /// The invisible step: on the way forward it makes the summary of the settings.
    /// </summary>
    public class SummaryStep : NonUIElementsBase
    {
        public SummaryStep(object workingSet) : base(workingSet)
        {
        }

        /// <summary>
        /// Runs when the wizard activates the invisible step and rebuilds the summary from the
        /// three stored values each time.
        /// </summary>
        public override bool OnElementActivate()
        {
            WorkingSet ws = WorkingSetReference();
            // For example, "Acme Builders", "April" and true give "Acme Builders, fiscal year from
            // April, sales tax"; any value but a boxed true gives "no sales tax".
            ws.SetValue("Summary", string.Format("{0}, fiscal year from {1}, {2}sales tax", ws.GetValue("CompanyName"),
                ws.GetValue("FiscalYearStart"), true.Equals(ws.GetValue("SalesTax")) ? "" : "no "));
            return true;
        }
    }

    public class FinishPage : TextPage
    {
        public FinishPage(object workingSet) : base(workingSet, "Click Finish to set up the company.", "")
        {
            // The summary shows the company's name: an "&" in it is no mnemonic.
            text.UseMnemonic = false;
        }

        public override bool OnElementActivate()
        {
            // The text is rebuilt on every activation, so coming back to Finish shows the current
            // summary.
            text.Text = "The company: " + Summary(WorkingSetReference());
            return base.OnElementActivate();
        }

        /// <summary>
        /// The summary, which the invisible step makes when Next passes it (a link to Finish
        /// passes no step).
        /// </summary>
        public static string Summary(WorkingSet ws)
        {
            // Without the Contains check, a run that never reached the summary step would have no
            // "Summary" value to show.
            return ws.Contains("Summary") ? (string)ws.GetValue("Summary") : "(not summed up: the steps were skipped)";
        }
    }
}
