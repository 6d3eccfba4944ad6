using System.Drawing;
using System.Windows.Forms;

namespace Sage.Windows.Forms.CommonLayoutControls
{
	/// <summary>
	/// The header bar of an application: its title on the left, its lozenges on the right.
	/// </summary>
	public class ApplicationHeaderControl : UserControl
	{
		private readonly Label _title = new Label();
		private readonly Panel _lozenges = new Panel();

		public ApplicationHeaderControl()
		{
			SuspendLayout();
			BackColor = Color.FromArgb(39, 104, 163);
			_title.Font = new Font("Arial", 14F, FontStyle.Bold);
			_title.ForeColor = Color.White;
			_title.Dock = DockStyle.Fill;
			_title.TextAlign = ContentAlignment.MiddleLeft;
			_title.Padding = new Padding(16, 0, 0, 0);
			_lozenges.Dock = DockStyle.Right;
			Controls.Add(_title);
			Controls.Add(_lozenges);
			Size = new Size(800, 48);
			ResumeLayout(false);
		}

		public string ApplicationTitle
		{
			get { return _title.Text; }
			set { _title.Text = value; }
		}

		/// <summary>
		/// The lozenges, at the right end of the bar in their own width.
		/// </summary>
		public LozengesControl LozengesAreaControl
		{
			set
			{
				_lozenges.Controls.Clear();
				if (value != null)
				{
					_lozenges.Width = value.Width;
					value.Dock = DockStyle.Fill;
					_lozenges.Controls.Add(value);
				}
			}
		}
	}
}
