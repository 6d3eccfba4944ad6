using System.Drawing;
using System.Windows.Forms;
using Sage.Business.CRE;

namespace Sage.Presentation.CRE
{
	/// <summary>
	/// Chooses one of the classes of a table set that a file code selects (a code of several
	/// bits, or 0 for all); SelectedName is the chosen class's name.
	/// </summary>
	public class FileSelectionForm : Form
	{
		private readonly ListBox _classes = new ListBox();
		private readonly Button _ok = new Button();

		public FileSelectionForm(TableSetClassNames classNames, int code)
		{
			Text = string.Format("{0} {1}", classNames.Description, TableSetClassNames.TableSetText);
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = MinimizeBox = ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterScreen;
			ClientSize = new Size(260, 200);
			Label prompt = new Label();
			prompt.Text = "Which kind of file?";
			prompt.Bounds = new Rectangle(12, 12, 236, 20);
			_classes.Bounds = new Rectangle(12, 36, 236, 120);
			_classes.Items.AddRange(classNames.CodeNames(code));
			_classes.SelectedIndexChanged += delegate { _ok.Enabled = _classes.SelectedIndex >= 0; };
			_ok.Text = "OK";
			_ok.Bounds = new Rectangle(92, 166, 75, 23);
			_ok.DialogResult = DialogResult.OK;
			_ok.Enabled = false;
			Button cancel = new Button();
			cancel.Text = "Cancel";
			cancel.Bounds = new Rectangle(173, 166, 75, 23);
			cancel.DialogResult = DialogResult.Cancel;
			Controls.AddRange(new Control[] { prompt, _classes, _ok, cancel });
			AcceptButton = _ok;
			CancelButton = cancel;
		}

		public string SelectedName
		{
			get { return (string)_classes.SelectedItem; }
		}
	}
}
