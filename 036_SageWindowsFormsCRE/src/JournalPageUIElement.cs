/*
 * Lets the user choose whether the journal is saved to a file or printed, and writes that choice
 * into the shared IJournal when the wizard moves forward. Activation copies the journal's current
 * file path into the text box. Leaving forward runs ValidateElement; for the file option it checks
 * that the path is absolute with a drive and has a .pdf or .txt extension, offers to create a
 * missing directory, and for an existing file tests exclusive access and asks before overwriting.
 * Each failure shows a message box and refuses the move.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.IO;
using System.Resources;
using System.Reflection;

using Sage.Business.CRE;

namespace Sage.Windows.Forms.CRE
{
	/// <summary>
	/// Wizard page for choosing whether the journal is saved to a file or printed.
	/// </summary>
	public class JournalPageUIElement : UIElementsBase
	{
		#region Controls
		private System.Windows.Forms.RadioButton SaveToFileRBtn;
		private System.Windows.Forms.Panel saveToFilePnl;
		private System.Windows.Forms.TextBox fileTxt;
		private System.Windows.Forms.Button browseBtn;
		private System.Windows.Forms.Panel SaveToFileSpacerPnl;
		private System.Windows.Forms.RadioButton printRBtn;
		private System.Windows.Forms.Panel printPnl;
		private System.Windows.Forms.Button selectPrinterBtn;
		private System.Windows.Forms.Panel filePnl;
		/// <summary>
		/// OverwritePrompt is turned off on this dialog; overwriting an existing file is confirmed
		/// in ValidateFileName instead.
		/// </summary>
		private System.Windows.Forms.SaveFileDialog saveFileDialog;
		private System.Windows.Forms.PrintDialog printDialog;
		private System.Drawing.Printing.PrintDocument printDocument;
		#endregion

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		private ResourceManager				_resourceManager			=	null;

		public JournalPageUIElement(object workingSet) : base(workingSet)
		{
			// Required for Windows Form Designer support
			InitializeComponent();
			
			_resourceManager = new ResourceManager("Sage.Windows.Forms.CRE.StringTable", Assembly.GetExecutingAssembly());
			Description =	_resourceManager.GetString("JOURNAL_SUBTITLE");
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if (disposing && components != null) 
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.SaveToFileRBtn = new System.Windows.Forms.RadioButton();
			this.saveToFilePnl = new System.Windows.Forms.Panel();
			this.filePnl = new System.Windows.Forms.Panel();
			this.fileTxt = new System.Windows.Forms.TextBox();
			this.SaveToFileSpacerPnl = new System.Windows.Forms.Panel();
			this.browseBtn = new System.Windows.Forms.Button();
			this.printRBtn = new System.Windows.Forms.RadioButton();
			this.printPnl = new System.Windows.Forms.Panel();
			this.selectPrinterBtn = new System.Windows.Forms.Button();
			this.saveFileDialog = new System.Windows.Forms.SaveFileDialog();
			this.printDialog = new System.Windows.Forms.PrintDialog();
			this.printDocument = new System.Drawing.Printing.PrintDocument();
			this.saveToFilePnl.SuspendLayout();
			this.filePnl.SuspendLayout();
			this.printPnl.SuspendLayout();
			this.SuspendLayout();
			// 
			// SaveToFileRBtn
			// 
			this.SaveToFileRBtn.Checked = true;
			this.SaveToFileRBtn.Dock = System.Windows.Forms.DockStyle.Top;
			this.SaveToFileRBtn.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.SaveToFileRBtn.Location = new System.Drawing.Point(0, 0);
			this.SaveToFileRBtn.Name = "SaveToFileRBtn";
			this.SaveToFileRBtn.Size = new System.Drawing.Size(376, 24);
			this.SaveToFileRBtn.TabIndex = 0;
			this.SaveToFileRBtn.TabStop = true;
			this.SaveToFileRBtn.Text = "Save to file";
			this.SaveToFileRBtn.CheckedChanged += new System.EventHandler(this.SaveToFile_CheckedChanged);
			// 
			// saveToFilePnl
			// 
			this.saveToFilePnl.Controls.Add(this.filePnl);
			this.saveToFilePnl.Controls.Add(this.SaveToFileSpacerPnl);
			this.saveToFilePnl.Controls.Add(this.browseBtn);
			this.saveToFilePnl.Dock = System.Windows.Forms.DockStyle.Top;
			this.saveToFilePnl.DockPadding.Left = 16;
			this.saveToFilePnl.Location = new System.Drawing.Point(0, 24);
			this.saveToFilePnl.Name = "saveToFilePnl";
			this.saveToFilePnl.Size = new System.Drawing.Size(376, 23);
			this.saveToFilePnl.TabIndex = 1;
			// 
			// filePnl
			// 
			this.filePnl.Controls.Add(this.fileTxt);
			this.filePnl.Dock = System.Windows.Forms.DockStyle.Fill;
			this.filePnl.DockPadding.Top = 2;
			this.filePnl.Location = new System.Drawing.Point(16, 0);
			this.filePnl.Name = "filePnl";
			this.filePnl.Size = new System.Drawing.Size(282, 23);
			this.filePnl.TabIndex = 3;
			// 
			// fileTxt
			// 
			this.fileTxt.Dock = System.Windows.Forms.DockStyle.Fill;
			this.fileTxt.Location = new System.Drawing.Point(0, 2);
			this.fileTxt.Name = "fileTxt";
			this.fileTxt.Size = new System.Drawing.Size(282, 22);
			this.fileTxt.TabIndex = 4;
			this.fileTxt.Text = "";
			this.fileTxt.Validating += new System.ComponentModel.CancelEventHandler(this.fileTxt_Validating);
			// 
			// SaveToFileSpacerPnl
			// 
			this.SaveToFileSpacerPnl.Dock = System.Windows.Forms.DockStyle.Right;
			this.SaveToFileSpacerPnl.Location = new System.Drawing.Point(298, 0);
			this.SaveToFileSpacerPnl.Name = "SaveToFileSpacerPnl";
			this.SaveToFileSpacerPnl.Size = new System.Drawing.Size(3, 23);
			this.SaveToFileSpacerPnl.TabIndex = 5;
			// 
			// browseBtn
			// 
			this.browseBtn.Dock = System.Windows.Forms.DockStyle.Right;
			this.browseBtn.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.browseBtn.Location = new System.Drawing.Point(301, 0);
			this.browseBtn.Name = "browseBtn";
			this.browseBtn.TabIndex = 6;
			this.browseBtn.Text = "B&rowse...";
			this.browseBtn.Click += new System.EventHandler(this.BrowseBtn_Click);
			// 
			// printRBtn
			// 
			this.printRBtn.Dock = System.Windows.Forms.DockStyle.Top;
			this.printRBtn.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.printRBtn.Location = new System.Drawing.Point(0, 47);
			this.printRBtn.Name = "printRBtn";
			this.printRBtn.Size = new System.Drawing.Size(376, 24);
			this.printRBtn.TabIndex = 7;
			this.printRBtn.Text = "Print";
			this.printRBtn.CheckedChanged += new System.EventHandler(this.Print_CheckedChanged);
			// 
			// printPnl
			// 
			this.printPnl.Controls.Add(this.selectPrinterBtn);
			this.printPnl.Dock = System.Windows.Forms.DockStyle.Top;
			this.printPnl.DockPadding.Left = 16;
			this.printPnl.Enabled = false;
			this.printPnl.Location = new System.Drawing.Point(0, 71);
			this.printPnl.Name = "printPnl";
			this.printPnl.Size = new System.Drawing.Size(376, 23);
			this.printPnl.TabIndex = 8;
			// 
			// selectPrinterBtn
			// 
			this.selectPrinterBtn.Dock = System.Windows.Forms.DockStyle.Left;
			this.selectPrinterBtn.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.selectPrinterBtn.Location = new System.Drawing.Point(16, 0);
			this.selectPrinterBtn.Name = "selectPrinterBtn";
			this.selectPrinterBtn.Size = new System.Drawing.Size(96, 23);
			this.selectPrinterBtn.TabIndex = 9;
			this.selectPrinterBtn.Text = "&Select Printer...";
			this.selectPrinterBtn.Click += new System.EventHandler(this.SelectPrinterBtn_Click);
			// 
			// saveFileDialog
			// 
			this.saveFileDialog.DefaultExt = "pdf";
			this.saveFileDialog.Filter = "Plain Text (*.txt)|*.txt|Adobe Portable Document Format (*.pdf)|*.pdf";
			this.saveFileDialog.FilterIndex = 2;
			this.saveFileDialog.OverwritePrompt = false;
			// 
			// printDialog
			// 
			this.printDialog.AllowPrintToFile = false;
			this.printDialog.Document = this.printDocument;
			// 
			// JournalPageUIElement
			// 
			this.Controls.Add(this.printPnl);
			this.Controls.Add(this.printRBtn);
			this.Controls.Add(this.saveToFilePnl);
			this.Controls.Add(this.SaveToFileRBtn);
			this.Name = "JournalPageUIElement";
			this.Size = new System.Drawing.Size(376, 240);
			this.saveToFilePnl.ResumeLayout(false);
			this.filePnl.ResumeLayout(false);
			this.printPnl.ResumeLayout(false);
			this.ResumeLayout(false);

		}

		public override bool OnElementActivate()
		{
			IJournal	journal		=	(IJournal)WorkingSetReference().GetValue("IJournal");
			// Refreshed on every activation, so the journal's stored path replaces whatever the
			// box held before.
			fileTxt.Text			=	journal.FilePath;
			return base.OnElementActivate ();
		}

		public override bool OnElementDeactivate(ElementDeactivationDirection eDirection)
		{
			// Only a forward move is validated; going back never blocks and never writes to the
			// journal.
			if (eDirection == ElementDeactivationDirection.eDirectionForward)
			{
				if (ValidateElement())
				{
					IJournal	journal		=	(IJournal)WorkingSetReference().GetValue("IJournal");

					// The print choice keeps the journal's existing FilePath and takes the printer
					// settings from the print dialog, whether or not Select Printer was ever
					// clicked.
					if (printRBtn.Checked)
					{
						journal.Settings	=	printDialog.PrinterSettings;
					}
					else if (SaveToFileRBtn.Checked)
					{
						// Settings is cleared so the journal carries no printer settings left over
						// from an earlier print choice.
						journal.FilePath	=	fileTxt.Text;
						journal.Settings	=	null;
					}
					return base.OnElementDeactivate (eDirection);
				}
				// Validation failed and an error or question has already been shown, so false is
				// returned instead of the base result.
				return false;
			}
			return base.OnElementDeactivate (eDirection);
		}
		#region Event Handlers
		/// <summary>
		/// SaveToFile_CheckedChanged : Updates Save to file UI to reflect current selection
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void SaveToFile_CheckedChanged(object sender, EventArgs e)
		{
			// Both radio buttons sit directly in this control, so checking one unchecks the other
			// and both handlers run, enabling only the chosen option's panel.
			saveToFilePnl.Enabled	=	SaveToFileRBtn.Checked;
		}
		/// <summary>
		/// Print_CheckedChanged : Updates print UI to reflect current selection
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void Print_CheckedChanged(object sender, EventArgs e)
		{
			printPnl.Enabled	=	printRBtn.Checked;
		}
        /// <summary>
        /// Launch the browse dialog and display filename 
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void BrowseBtn_Click(object sender, EventArgs e)
		{
			if (saveFileDialog.ShowDialog(this) == DialogResult.OK)
			{
				fileTxt.Text		=	saveFileDialog.FileName;
			}
		}
        /// <summary>
        /// Set the printer for printout
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void SelectPrinterBtn_Click(object sender, EventArgs e)
		{
			// The dialog result is ignored; printDialog keeps the last chosen printer, and its
			// PrinterSettings are read on forward deactivation.
			printDialog.ShowDialog(this);
		}
		#endregion
		#region	Validation
		/// <summary>
		/// ValidateElement	:	Determines if the current element is valid.
		/// </summary>
		/// <returns></returns>
		private bool ValidateElement()
		{
			if (SaveToFileRBtn.Checked)
			{
				return ValidateFileName();
			}
			return true;
		}

		/// <summary>
		/// ValidateFileName : Validates the file path and type; if the file exists, checks it is accessible
		/// and asks whether it may be overwritten.
		/// </summary>
		/// <returns></returns>
		private bool ValidateFileName()
		{
			string	message		=	string.Empty;

			if (fileTxt.Text == string.Empty)
			{
				message			=	_resourceManager.GetString("NO_FILE_NAME");
				DisplayError(message);
				return false;
			}

			if (ValidateDirectory())
			{
				string		ext			=	Path.GetExtension(fileTxt.Text);
				// The comparison ignores case: "journal.Pdf" passes and "journal.doc" fails. A
				// missing extension has normally already been filled in by fileTxt_Validating.
				if ((ext.ToUpper() != ".PDF") && (ext.ToUpper() != ".TXT"))
				{
					message				=	string.Format(_resourceManager.GetString("INVALID_FILE_TYPE"), ext);
					DisplayError(message);
					return false;
				}

				FileInfo	fileInfo	=	new FileInfo(fileTxt.Text);

				if(fileInfo.Exists)
				{
					try
					{
                        // Opening for read/write with FileShare.None fails if another process
                        // holds the file, which is how an in-use file is detected. The stream is
                        // closed at once.
                        FileStream file = fileInfo.Open(FileMode.Open, FileAccess.ReadWrite, FileShare.None);

                        if (file != null)
						file.Dispose();
					}
					catch (IOException)
					{
						message			=	string.Format(_resourceManager.GetString("FILE_IN_USE"), fileTxt.Text);
                        DisplayError(message);
                        return false;
					}
					catch (Exception ex)
					{
						// Other failures, such as lacking permission, report the file as
						// inaccessible and trace the exception text.
						message			=	string.Format(_resourceManager.GetString("FILE_INACCESSIBLE"), fileTxt.Text);
						DisplayError(message);
						Sage.Diagnostics.InfoTrace.WriteLine(this, ex.Message);
                        return false;
					}

					// Reached only after the exclusive open succeeded. Answering No refuses the
					// move and Yes accepts overwriting.
					DialogResult	dialogResult	=	MessageBox.Show(this, string.Format(_resourceManager.GetString("FILE_EXISTS"), fileTxt.Text), _resourceManager.GetString("JOURNAL_WARNING"), MessageBoxButtons.YesNo, MessageBoxIcon.Warning);
					if(dialogResult == DialogResult.No)
					{
						return false;
					}
				}
			}
			else
			{
				return false;
			}
			return true;
		}
		/// <summary>
		/// ValidateDirectory : Validates the path to the file to save and asks for permission if it needs to create the directory.
		/// </summary>
		/// <returns></returns>
		private bool ValidateDirectory()
		{
			string	message		=	string.Empty; 
			string	directory	=	string.Empty;

			try
			{
				// The DirectoryInfo is built only so that its constructor rejects malformed paths,
				// such as ones with invalid characters; the object itself is not used.
				DirectoryInfo	info	=	new DirectoryInfo(fileTxt.Text);
			}
			catch (Exception ex)
			{
				message				=	string.Format(_resourceManager.GetString("INVALID_DIRECTORY"), fileTxt.Text);
				DisplayError(message);
				Sage.Diagnostics.InfoTrace.WriteLine(this, ex.Message);
				return false;
			}

			directory	=	Path.GetDirectoryName(fileTxt.Text);

			// A volume separator is required in the directory part, so a relative
			// "logs\journal.pdf" (directory "logs") or a UNC path is rejected.
			if((directory == string.Empty) || (!PathHasDrive(directory)))
			{
				message				=	string.Format(_resourceManager.GetString("INVALID_DIRECTORY"), fileTxt.Text);
				DisplayError(message);
				return false;
			}

			// A drive-relative "C:journal.pdf" has directory "C:" and passes the drive test, but
			// its root "C:" has no trailing separator, so it is rejected here.
			// "C:\Logs\journal.pdf" has root "C:\" and passes.
			string		path		=	Path.GetPathRoot(fileTxt.Text);

			if (!path.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) && 
				!path.EndsWith(System.IO.Path.AltDirectorySeparatorChar.ToString()))
			{
				message				=	string.Format(_resourceManager.GetString("INVALID_DIRECTORY"), fileTxt.Text);
				DisplayError(message);
				return false;
			}

			// A missing directory is created only if the user agrees; refusing or a failed
			// creation returns false.
			if(!Directory.Exists(directory))
			{
				string			message1	=	string.Format(_resourceManager.GetString("DIRECTORY_DOES_NOT_EXIST"), directory);

				DialogResult	dialogResult	=	MessageBox.Show(this, message1, _resourceManager.GetString("JOURNAL_WARNING"), MessageBoxButtons.YesNo, MessageBoxIcon.Warning);

				if(dialogResult == DialogResult.Yes)
				{
					try
					{
						Directory.CreateDirectory(directory);
					}
					catch(Exception ex)
					{
						string		message2	=	string.Format(_resourceManager.GetString("INVALID_DIRECTORY"), directory);
						DisplayError(message2);
						Sage.Diagnostics.InfoTrace.WriteLine(this, ex.Message);
						return false;
					}
				}
				else
				{
					return false;
				}
			}
			return true;
		}
		/// <summary>
		/// PathHasDrive : Determines if a path has a valid drive letter
		/// </summary>
		/// <param name="path"></param>
		/// <returns></returns>
		private bool PathHasDrive(string path)
		{
			// On Windows the volume separator is ':', so a colon anywhere in the directory counts
			// as a drive.
			if (path.IndexOf( System.IO.Path.VolumeSeparatorChar.ToString()) == -1)
			{
				return false;
			}
			return true;
		}
		/// <summary>
		/// DisplayError : Displays any errors for validation
		/// </summary>
		/// <param name="message"></param>
		private void DisplayError(string message)
		{
			// Every validation failure goes through here, so each shows the same caption and error
			// icon.
			MessageBox.Show(this, message, _resourceManager.GetString("JOURNAL_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Error);
		}
		#endregion

		private void fileTxt_Validating(object sender, System.ComponentModel.CancelEventArgs e)
		{
			try
			{
				// Runs when the text box loses focus. A name with no extension gets ".pdf", so
				// "C:\Logs\journal" becomes "C:\Logs\journal.pdf". An empty box is left for
				// ValidateFileName to report, and any exception leaves the text unchanged.
				if ((fileTxt.Text != string.Empty) && (!Path.HasExtension(fileTxt.Text)))
				{
					fileTxt.Text += ".pdf";
				}
			}
			catch(Exception) {}
		}
	}
}
