/*
 * SetUp shows a form holding the control, initialised from Activation.xml found next to the test
 * assembly, and a Next button, and takes the control's first child as the grid. Each test acts
 * through X11 keys and the pointer, then checks both the grid and _control.Config. The helpers at
 * the end read what is shown. Shown reads the visible rows' formatted text; ViewStyle catches the
 * style that PrepareViewStyleInfo gives a cell while its value is formatted; Raise calls protected
 * drag handlers; MessageShownDuring closes message boxes. Row and column arguments count from 1,
 * and helpers subtract 1 to index Rows and Cells.
 */
using System;
using System.Collections;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;
using NUnit.Framework;
using solroRenDataObjects;
using Solvinor.Presentation;
using Sage.Windows.Forms.AOF.Tests;
using Syncfusion.Windows.Forms.Grid;

namespace weldeVik
{
    /// <summary>
    /// The activation grid on a form under Xvfb, with the example's activation configuration
    /// (Activation.xml) and activation file (Codes.xml): the applications shown, a code typed in
    /// and refused with the tip, a dropped activation file read, validation refused with nothing
    /// saved; then the rules they rest on. The activation codes' check is a licence check whose
    /// stand-in refuses every code: no test passes it.
    /// </summary>
    [TestFixture, Apartment(ApartmentState.STA)]
    public class ActivationGridTests
    {
        /// <summary>
        /// Activation.xml and Codes.xml are read from the folder of the test assembly.
        /// </summary>
        private static readonly string Folder = Path.GetDirectoryName(typeof(ActivationGridTests).Assembly.Location);

        private Form _form;
        private ActivationGridControl _control;
        private GridDataBoundGrid _grid;
        private Button _next;

        [SetUp]
        public void ShowForm()
        {
            _form = new Form { ClientSize = new Size(480, 220), StartPosition = FormStartPosition.Manual, Location = new Point(40, 40) };
            _control = new ActivationGridControl { Bounds = new Rectangle(10, 10, 460, 160) };
            _control.Initialize(Path.Combine(Folder, "Activation.xml"));
            _next = new Button { Bounds = new Rectangle(395, 182, 75, 26) };
            _form.Controls.AddRange(new Control[] { _control, _next });
            // The test relies on the grid being the control's first child.
            _grid = (GridDataBoundGrid)_control.Controls[0];
            _form.Show();
            // The rows are filled only after the form is shown, so the pump waits for them.
            X11.Pump(() => _grid.Rows.Count > 0);
        }

        [TearDown]
        public void CloseForm()
        {
            _form.Dispose();
        }

        [Test]
        public void ShowsTheApplicationsOfTheConfiguration()
        {
            // Of the five applications in the configuration, the third row is hidden, so four
            // names show.
            Assert.That(Shown(1), Is.EqualTo(new[] { "General Ledger", "Accounts Payable", "Payroll", "Spreadsheet Link" }));
            Assert.That(_grid.Columns.Cast<DataGridViewColumn>().Select(c => c.HeaderText), Is.EqualTo(new[] { "Application", "Uses", "Activation Code" }));
            Assert.That(_grid.Rows[2].Visible, Is.False, "Data Conversion, Visible 0");
        }

        [Test]
        public void TypedCodeIsRefusedWithTheTip()
        {
            // This is the index the grid uses; it is one more than the position of the cell in
            // Rows[...].Cells.
            int code = _grid.NameToColIndex("ActivationCode");
            _grid.CurrentCell.SetPositionNoActivate(1, code);
            // The carriage return ends the edit, committing the code to the first application,
            // General Ledger.
            Type("GL5-7Q2M-K8WD\r");
            AccountingApp ledger = _control.Config.AccountingApps[0];
            // The value reaches the configuration only after the key events have run, so the pump
            // waits for it.
            Assert.That(X11.Pump(() => ledger.ActivationCode == "GL5-7Q2M-K8WD"), Is.True);
            Assert.That(ledger.IsValidActivationInfo, Is.False);
            Assert.That(ViewStyle(1, code).TextColor, Is.EqualTo(Color.Red));

            // The tip is private, so it is reached by reflection; renaming the field breaks this
            // test.
            HoverTip tip = (HoverTip)typeof(ActivationGridControl).GetField("_tip", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(_control);
            PointAt(1, code);
            Assert.That(X11.Pump(() => tip.TipForm.Visible), Is.True);
            Assert.That(tip.Text, Is.EqualTo("The activation code for General Ledger is refused: activation codes cannot be checked here."));
            // Column 1 of row 1 is the application name, another cell, so the tip must hide.
            PointAt(1, 1);
            Assert.That(X11.Pump(() => !tip.TipForm.Visible), Is.True, "the tip goes as the pointer leaves the cell");
        }

        [Test]
        public void DroppedActivationFileIsRead()
        {
            // The data and the arguments are the ones a drop of this file carries, with no keys
            // held, at point (0, 0), and copy as the only allowed effect.
            DataObject file = new DataObject(DataFormats.FileDrop, new[] { Path.Combine(Folder, "Codes.xml") });
            DragEventArgs drop = new DragEventArgs(file, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.None);
            Raise("OnDragEnter", drop);
            // Accepting the drag sets Copy; the same arguments then go to the drop handler.
            Assert.That(drop.Effect, Is.EqualTo(DragDropEffects.Copy));
            Raise("OnDragDrop", drop);

            Assert.That(Shown(2), Is.EqualTo(new[] { "5", "", "2", "1" }));
            Assert.That(Shown(3), Is.EqualTo(new[] { "GL5-7Q2M-K8WD", "", "PR2-3HXV-91TC", "" }));
            // The configuration keeps its own five applications; an application found only in the
            // dropped file is not added.
            Assert.That(_control.Config.AccountingApps.Select(a => a.ScreenName), Is.EqualTo(new[] { "GL", "AP", "CV", "PR", "XL" }), "Estimating, only in the file, is left out");
            Assert.That(_control.Config.AccountingApps.Any(a => a.IsValidActivationInfo), Is.False);
        }

        [Test]
        public void ValidationIsRefusedAndSavesNothing()
        {
            string saved = Path.Combine(Path.GetTempPath(), "weldeVik-activated.xml");
            // Deleting the file first means any file found afterwards can only have been written
            // by this call.
            File.Delete(saved);
            bool valid = true;
            // The validation shows a message box; MessageShownDuring closes it so the call can
            // return.
            string message = MessageShownDuring(() => valid = _control.ValidateActivationInfo(saved));
            Assert.That(valid, Is.False);
            Assert.That(message, Is.EqualTo("The activation information was refused: activation codes cannot be checked here."));
            Assert.That(File.Exists(saved), Is.False);
            // CurrentCellAddress is zero-based, with the column as X and the row as Y: (2, 0) is
            // Activation Code in the first row.
            Assert.That(_grid.CurrentCellAddress, Is.EqualTo(new Point(2, 0)), "the first refused application's code");
            Assert.That(_grid.IsCurrentCellInEditMode, Is.True);
        }

        [Test]
        public void ValidationWithNoConfigurationIsRefused()
        {
            // This control is never initialised, so it has no configuration to validate.
            ActivationGridControl empty = new ActivationGridControl { Bounds = new Rectangle(10, 10, 460, 160) };
            _form.Controls.Add(empty);
            bool valid = true;
            string message = MessageShownDuring(() => valid = empty.ValidateActivationInfo(null));
            Assert.That(valid, Is.False);
            Assert.That(message, Is.EqualTo("There is nothing to validate!"));
        }

        [Test]
        public void PreActivatedOdApplicationLosesItsCode()
        {
            string xmlFile = Path.Combine(Path.GetTempPath(), "weldeVik-od.xml");
            File.WriteAllText(xmlFile, "<Configuration><AccountingApps>"
                + "<AccountingApp><ScreenName>OD</ScreenName><ActivationCode>OD1</ActivationCode><PreActivated>1</PreActivated></AccountingApp>"
                + "<AccountingApp><ScreenName>GL</ScreenName><ActivationCode>GL1</ActivationCode><PreActivated>1</PreActivated></AccountingApp>"
                + "</AccountingApps></Configuration>");
            _control.Initialize(xmlFile);
            // The pre-activated OD application loses its code, while GL keeps GL1.
            Assert.That(_control.Config.AccountingApps.Select(a => a.ActivationCode), Is.EqualTo(new[] { "", "GL1" }));
        }

        [Test]
        public void UsesShowEmptyForZeroAndTakeNoEntryWhereDisabled()
        {
            int uses = _grid.NameToColIndex("NumUses");
            // Row 1's uses count shows as an empty cell.
            Assert.That(ViewStyle(1, uses).CellValue, Is.EqualTo(""));
            GridStyleInfo disabled = ViewStyle(5, uses);
            Assert.That(disabled.ReadOnly, Is.True);
            Assert.That(disabled.BackColor, Is.EqualTo(Color.LightGray));
            _grid.CurrentCell.SetPositionNoActivate(5, uses);
            // Row 5 is Spreadsheet Link (AccountingApps[4]); its uses cell is read-only, so typing
            // must leave 1 in place and start no edit.
            Type("7");
            // A predicate that never holds lets the typed key be handled for the whole span before
            // the checks.
            X11.Pump(() => false, 1);
            Assert.That(_control.Config.AccountingApps[4].NumUses, Is.EqualTo("1"));
            Assert.That(_grid.IsCurrentCellInEditMode, Is.False);
        }

        [Test]
        public void TabFromTheLastRowLeavesTheGridForwardValidatingTheRow()
        {
            bool? forward = null;
            _control.WrapCellNextControlInForm += (sender, e) => forward = e.IsMovingForward;
            _grid.CurrentCell.SetPositionNoActivate(5, _grid.NameToColIndex("ActivationCode"));
            // Row 5 is the last row, so Tab from its code commits XL1 and then leaves the grid.
            Type("XL1\t");
            Assert.That(X11.Pump(() => forward != null), Is.True);
            Assert.That(forward, Is.True);
            AccountingApp link = _control.Config.AccountingApps[4];
            Assert.That(link.ActivationCode, Is.EqualTo("XL1"));
            Assert.That(link.ToolTipText, Is.EqualTo("The activation code for Spreadsheet Link is refused: activation codes cannot be checked here."));
            // Focus moves forward to the Next button, the control after the grid.
            Assert.That(X11.Pump(() => _next.Focused), Is.True);
        }

        // Types on the form, made active, into the grid.
        // Runs the action, closing each message box it shows; returns the last one's text.
        private static string MessageShownDuring(Action action)
        {
            string message = null;
            // The using block disposes the timer once the action returns.
            using (System.Windows.Forms.Timer answer = new System.Windows.Forms.Timer { Interval = 50 })
            {
                // Every 50 ms, while the action's dialog runs its own message loop, each message
                // box found is read and closed; a later box overwrites the text of an earlier one.
                answer.Tick += delegate
                {
                    // OpenForms is copied first because closing a form changes it during the loop.
                    foreach (Form open in new ArrayList(Application.OpenForms))
                    {
                        if (open.GetType().Name == "MessageBoxForm")
                        {
                            // Mono's message box draws its text; it keeps it in msgbox_text.
                            message = (string)open.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(open);
                            open.Close();
                        }
                    }
                };
                answer.Start();
                action();
            }
            return message;
        }

        private void Type(string keys)
        {
            X11.Activate(_form);
            // Keys typed before the form is active could go to another window, so the pump waits
            // until it is.
            X11.Pump(() => Form.ActiveForm == _form);
            _grid.Focus();
            X11.Type(_form, keys);
        }

        // Moves the pointer into grid cell row, column.
        private void PointAt(int row, int column)
        {
            // The display rectangle is zero-based; the pointer goes 10 pixels right and 5 pixels
            // down from the cell's top-left corner.
            Rectangle cell = _grid.GetCellDisplayRectangle(column - 1, row - 1, false);
            X11.MovePointer(_grid.PointToScreen(new Point(cell.Left + 10, cell.Top + 5)));
        }

        // A file dragged over the grid and let go: Windows Forms calls these on the control.
        private void Raise(string method, DragEventArgs e)
        {
            // OnDragEnter and OnDragDrop are protected on Control, so they are called by
            // reflection on the grid.
            typeof(Control).GetMethod(method, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(_grid, new object[] { e });
        }

        // The style grid cell row, column is shown with, as the control prepares it.
        private GridStyleInfo ViewStyle(int row, int column)
        {
            GridStyleInfo style = null;
            // Only the event for this cell is kept; if none fires for it, the method returns null.
            GridPrepareViewStyleInfoEventHandler seen = (sender, e) =>
            {
                if (e.RowIndex == row && e.ColIndex == column)
                    style = e.Style;
            };
            _grid.PrepareViewStyleInfo += seen;
            // Reading the formatted value makes the grid prepare the cell's style, which fires the
            // handler while it is attached.
            object shown = _grid.Rows[row - 1].Cells[column - 1].FormattedValue;
            _grid.PrepareViewStyleInfo -= seen;
            return style;
        }

        // The shown rows' text in grid column c.
        private string[] Shown(int column)
        {
            // Hidden rows are skipped, so the array's indexes follow the visible rows only.
            return _grid.Rows.Cast<DataGridViewRow>().Where(r => r.Visible).Select(r => (string)r.Cells[column - 1].FormattedValue).ToArray();
        }
    }
}
