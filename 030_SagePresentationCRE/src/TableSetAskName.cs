using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Sage.Business.CRE;

namespace Sage.Presentation.CRE
{
	/// <summary>
	/// Asks for the name of a data file of a table set class: one of the files there are (Names)
	/// or a new name. OK raises ValidateSelectedName, whose handler may cancel it (the dialog then
	/// stays open). With NoCancel the dialog has no Cancel button.
	/// </summary>
	public class TableSetAskName : Form
	{
		private readonly Label _prompt = new Label();
		private readonly ComboBox _name = new ComboBox();
		private readonly Button _ok = new Button();
		private readonly Button _cancel = new Button();
		private TableSetClassNames _classNames;

		public event CancelEventHandler ValidateSelectedName;

		public TableSetAskName()
		{
			Text = "Data file";
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = MinimizeBox = ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterScreen;
			ClientSize = new Size(320, 104);
			_prompt.Bounds = new Rectangle(12, 12, 296, 20);
			_name.Bounds = new Rectangle(12, 36, 296, 21);
			_name.TextChanged += delegate { _ok.Enabled = SelectedName.Length > 0; };
			_ok.Text = "OK";
			_ok.Bounds = new Rectangle(152, 70, 75, 23);
			_ok.Enabled = false;
			_ok.Click += new EventHandler(OnOk);
			_cancel.Text = "Cancel";
			_cancel.Bounds = new Rectangle(233, 70, 75, 23);
			_cancel.DialogResult = DialogResult.Cancel;
			Controls.AddRange(new Control[] { _prompt, _name, _ok, _cancel });
			AcceptButton = _ok;
			CancelButton = _cancel;
		}

		public TableSetClassNames ClassNames
		{
			get { return _classNames; }
			set { _classNames = value; }
		}

		/// <summary>
		/// The files to choose from.
		/// </summary>
		public TableSetName[] Names
		{
			set
			{
				_name.Items.Clear();
				foreach (TableSetName name in value)
				{
					_name.Items.Add(name.Name);
				}
			}
		}

		public bool NoCancel
		{
			set { _cancel.Visible = !value; }
		}

		/// <summary>
		/// Readies the dialog for the files of code: its prompt, and the first file to choose, or
		/// the first class's own name when there is none.
		/// </summary>
		public void Ready(int code)
		{
			string[] classes = _classNames.CodeNames(code);
			Text = string.Format("{0} {1}", _classNames.Description, TableSetClassNames.TableSetText);
			_prompt.Text = string.Format("Name of the {0} {1} ({2}):", _classNames.Description, TableSetClassNames.TableSetText, string.Join(", ", classes));
			_name.Text = _name.Items.Count > 0 ? (string)_name.Items[0] : classes.Length > 0 ? classes[0] : "";
		}

		/// <summary>
		/// The name entered or chosen.
		/// </summary>
		public string SelectedName
		{
			get { return _name.Text.Trim(); }
		}

		public string SelectedNameWithExtension
		{
			get { return SelectedName + "." + _classNames.Dictionary; }
		}

		/// <summary>
		/// The file of the name, once there is one.
		/// </summary>
		public TableSetName SelectedTableSetName
		{
			get { return _classNames.FindName(SelectedName); }
		}

		private void OnOk(object sender, EventArgs e)
		{
			CancelEventArgs validate = new CancelEventArgs();
			if (ValidateSelectedName != null)
			{
				ValidateSelectedName(this, validate);
			}
			if (!validate.Cancel)
			{
				DialogResult = DialogResult.OK;
			}
		}
	}
}
