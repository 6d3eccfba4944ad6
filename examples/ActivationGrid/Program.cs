using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using solroRenDataObjects;
using weldeVik;

namespace ActivationGrid
{
    /// <summary>
    /// An activation screen. weldeVik's ActivationGridControl shows the accounting applications of
    /// an activation configuration (Activation.xml beside the program, or the file named first on
    /// the command line, for the registration name named second); uses and activation codes are
    /// typed into its cells, or come with an activation file dropped on it (Codes.xml). Validate
    /// checks them and, once they are accepted, writes Activated.xml beside the program. Every
    /// step prints what the grid holds.
    /// </summary>
    class ActivationForm : Form
    {
        internal readonly ActivationGridControl grid = new ActivationGridControl();
        internal readonly Button validate = new Button();
        readonly string savePath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Activated.xml");

        public ActivationForm(string xmlFile, string registrationName)
        {
            Text = "Activation";
            ClientSize = new Size(480, 220);
            StartPosition = FormStartPosition.Manual;
            Location = new Point(20, 80);
            if (registrationName == null)
                grid.Initialize(xmlFile);
            else
                grid.Initialize(xmlFile, registrationName);
            grid.Bounds = new Rectangle(10, 10, 460, 160);
            grid.ActivationCodeColumnSize = 150;
            validate.Text = "Validate";
            validate.Bounds = new Rectangle(395, 182, 75, 26);
            Controls.AddRange(new Control[] { grid, validate });
            grid.WrapCellNextControlInForm += (sender, e) => Print("Tab out of the grid (forward: " + e.IsMovingForward + ")");
            validate.Click += delegate
            {
                bool accepted = grid.ValidateActivationInfo(savePath);
                Print("Validate: " + (accepted ? "accepted, saved " + savePath : "refused"));
            };
        }

        internal void Print(string step)
        {
            Console.WriteLine(step);
            foreach (AccountingApp app in grid.Config.AccountingApps)
                Console.WriteLine("  {0,-18} uses {1,-3} code {2,-16} {3}", app.FullAppName, app.NumUses, app.ActivationCode,
                    app.Visible == 1 ? (app.IsValidActivationInfo ? "valid" : "invalid: " + app.ToolTipText) : "(hidden)");
        }
    }

    static class Program
    {
        [STAThread]
        static void Main(string[] args)
        {
            string xmlFile = args.Length > 0 ? args[0] : Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Activation.xml");
            ActivationForm form = new ActivationForm(xmlFile, args.Length > 1 ? args[1] : null);
            form.Shown += delegate { form.Print("Loaded " + xmlFile + " for " + form.grid.Config.RegistrationName); };
            Application.Run(form);
        }
    }
}
