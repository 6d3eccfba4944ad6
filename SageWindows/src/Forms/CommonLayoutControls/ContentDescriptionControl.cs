/*
 * Shows a bold blue title band with a wrapping description beneath it and a one-pixel grey rule
 * along the bottom; the two properties only pass text through to their labels.
 */
using System.Drawing;
using System.Windows.Forms;

namespace Sage.Windows.Forms.CommonLayoutControls
{
	/// <summary>
	/// The title and description of the content shown below it, over a rule.
	/// </summary>
	public class ContentDescriptionControl : UserControl
	{
		private readonly Label _title = new Label();
		private readonly Label _description = new Label();

		public ContentDescriptionControl()
		{
			SuspendLayout();
			BackColor = Color.White;
			Font = new Font("Arial", 8.25F);
			_title.Font = new Font("Arial", 12F, FontStyle.Bold);
			_title.ForeColor = Color.FromArgb(39, 104, 163);
			_title.Dock = DockStyle.Top;
			_title.Height = 26;
			_title.Padding = new Padding(20, 6, 20, 0);
			_description.Dock = DockStyle.Fill;
			_description.Padding = new Padding(20, 4, 20, 4);
			Panel rule = new Panel();
			rule.Dock = DockStyle.Bottom;
			rule.Height = 1;
			rule.BackColor = Color.FromArgb(223, 219, 217);
			// Docking is laid out from the last control added, so the title claims the top and the
			// rule the bottom before the description fills what remains.
			Controls.Add(_description);
			Controls.Add(rule);
			Controls.Add(_title);
			Size = new Size(528, 72);
			ResumeLayout(false);
		}

		public string ContentTitle
		{
			get { return _title.Text; }
			set { _title.Text = value; }
		}

		public string ContentDescription
		{
			get { return _description.Text; }
			set { _description.Text = value; }
		}
	}
}
