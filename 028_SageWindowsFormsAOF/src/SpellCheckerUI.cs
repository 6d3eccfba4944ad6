using System;
using System.Collections;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.IO;
using mshtml;

using Sage.Data.AOF;
using Syncfusion.Windows.Forms.Grid;

namespace Sage.Windows.Forms.AOF
{
	internal class SpellCheckerUI : System.Windows.Forms.Form
	{
		const int SSCE_IGNORE_ACTION = 105;
		/// <summary>
		/// Bit in the CheckString result that marks the text as fully checked.
		/// </summary>
		const int COMPLETE = 0x40;

		/// <summary>
		/// Current row and column position in the grid.
		/// </summary>
		private int _row			= 1;
		private int _col			= 1;

		/// <summary>
		/// Stores the current word that is being examined.
		/// </summary>
		private string _currentWord = string.Empty;

		/// <summary>
		/// Stores the text of the current grid cell.
		/// </summary>
		private string _cellText	= string.Empty;

		/// <summary>
		/// Character position of the misspelled word.
		/// </summary>
		private int _cursor			= 0;

		/// <summary>
		/// Sid (session id) of the spell checker object calls.
		/// </summary>
		private short _sid			= 0;

		/// <summary>
		/// The number of the spell checking dictionary used when the user wants to add or ignore 
		/// words in the Spell Checker.
		/// </summary>
		private short _userLexId			= 0;

		/// <summary>
		/// Hashtable of all current corrected words.
		/// </summary>
		private Hashtable _corrections  = new Hashtable();

		/// <summary>
		/// Columns to spell check.
		/// </summary>
		private StringCollection _checkTheseColumns = new StringCollection();

		/// <summary>
		/// Cell Types to spell check.
		/// </summary>
		private StringCollection _checkTheseCellTypes = new StringCollection();

		/// <summary>
		/// Will only check the selected cell if true.
		/// </summary>
		private bool _currentCellOnly = false;


		/// <summary>
		/// List of all spell check lexicon id's
		/// </summary>
		private ArrayList _lexIds = new ArrayList();

		/// <summary>
		/// Ignore the current misspelled word
		/// </summary>
		private bool _ignoreOnce = false;

		/// <summary>
		/// Browser used to display the "NotInDictionary" text.
		/// </summary>
		private AxSHDocVw.AxWebBrowser NotInDictionary;
		private string _tempFile = "";

		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Button ActionButton;
		private System.Windows.Forms.Button AddToDictionaryButton;
		private System.Windows.Forms.Button ChangeButton;
		private System.Windows.Forms.Button ChangeAllButton;
		private System.Windows.Forms.Button IgnoreAll;
		private System.Windows.Forms.Button _CancelButton;
		private System.Windows.Forms.ListBox SuggestionList;
		private System.Windows.Forms.Label NotInDictionaryLabel;
		private System.Windows.Forms.Label SuggestionsLabel;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		private Interop.SentryASC.SpellChecker _spellChecker;

		private Syncfusion.Windows.Forms.Grid.GridDataBoundGrid _grid;
		private SpellCheckerCache _spellCheckerCache;

		public SpellCheckerUI(Syncfusion.Windows.Forms.Grid.GridDataBoundGrid grid, SpellCheckerCache spellCheckerCache)
		{
			_grid = grid;
			_spellCheckerCache = spellCheckerCache;
			if (_spellCheckerCache == null)
				throw new ArgumentException("Spell Checker Cache object cannot be null.");
			_row = _grid.CurrentCell.RowIndex;
			_col = _grid.CurrentCell.ColIndex;
			// If the cell is being edited, only that cell is checked until the user chooses to go
			// on.
			if (_grid.CurrentCell.IsEditing)
				_currentCellOnly = true;
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			// Hook a few events.
			_spellCheckerCache.RefreshDictionary += new SpellCheckerCache.RefreshDictionaryHandler(_spellCheckerCache_OnRefreshDictionary);
			_spellChecker = SpellCheckerCache.GetInitializedSpellChecker(ref _sid, ref _userLexId, ref _lexIds);

			SuggestionList.SelectedIndexChanged += new EventHandler (SuggestionList_SelectedIndexChanged);
			Closed += new EventHandler (SpellCheckerUI_Closed);

			// Setup the channel for the spell checker web control.
			_tempFile = Path.GetTempFileName();
			StreamWriter w = new StreamWriter(File.OpenWrite(_tempFile));
			w.Write("<body/>");
			w.Flush();
			w.Close();
			object o = null;
			object o2 = null;
			object o3 = null;
			object o4 = null;
			NotInDictionary.Navigate(_tempFile, ref o, ref o2, ref o3, ref o4);
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Properties
		public StringCollection CheckTheseColumns
		{
			get{return _checkTheseColumns;}
			set{_checkTheseColumns = value;}
		}

		public StringCollection CheckTheseCellTypes
		{
			get{return _checkTheseCellTypes;}
			set{_checkTheseCellTypes = value;}
		}
		#endregion

		#region Public Methods
		public void InvokeSpellChecker()
		{
			Show();
			Go();
		}
		#endregion

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(SpellCheckerUI));
			this.NotInDictionaryLabel = new System.Windows.Forms.Label();
			this.SuggestionList = new System.Windows.Forms.ListBox();
			this.SuggestionsLabel = new System.Windows.Forms.Label();
			this.ActionButton = new System.Windows.Forms.Button();
			this.AddToDictionaryButton = new System.Windows.Forms.Button();
			this.ChangeButton = new System.Windows.Forms.Button();
			this.ChangeAllButton = new System.Windows.Forms.Button();
			this.IgnoreAll = new System.Windows.Forms.Button();
			this._CancelButton = new System.Windows.Forms.Button();
			this.panel1 = new System.Windows.Forms.Panel();
			this.NotInDictionary = new AxSHDocVw.AxWebBrowser();
			this.panel1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.NotInDictionary)).BeginInit();
			this.SuspendLayout();
			// 
			// NotInDictionaryLabel
			// 
			this.NotInDictionaryLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.NotInDictionaryLabel.Location = new System.Drawing.Point(8, 3);
			this.NotInDictionaryLabel.Name = "NotInDictionaryLabel";
			this.NotInDictionaryLabel.Size = new System.Drawing.Size(152, 13);
			this.NotInDictionaryLabel.TabIndex = 0;
			this.NotInDictionaryLabel.Text = "Not in Dictionary&:";
			// 
			// SuggestionList
			// 
			this.SuggestionList.Location = new System.Drawing.Point(8, 144);
			this.SuggestionList.Name = "SuggestionList";
			this.SuggestionList.Size = new System.Drawing.Size(329, 82);
			this.SuggestionList.TabIndex = 2;
			// 
			// SuggestionsLabel
			// 
			this.SuggestionsLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.SuggestionsLabel.Location = new System.Drawing.Point(8, 120);
			this.SuggestionsLabel.Name = "SuggestionsLabel";
			this.SuggestionsLabel.Size = new System.Drawing.Size(98, 15);
			this.SuggestionsLabel.TabIndex = 3;
			this.SuggestionsLabel.Text = "Suggestions:";
			// 
			// ActionButton
			// 
			this.ActionButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.ActionButton.Location = new System.Drawing.Point(344, 29);
			this.ActionButton.Name = "ActionButton";
			this.ActionButton.Size = new System.Drawing.Size(100, 23);
			this.ActionButton.TabIndex = 4;
			this.ActionButton.Text = "&Ignore Once";
			this.ActionButton.Click += new System.EventHandler(this.ActionButton_Click);
			// 
			// AddToDictionaryButton
			// 
			this.AddToDictionaryButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.AddToDictionaryButton.Location = new System.Drawing.Point(344, 90);
			this.AddToDictionaryButton.Name = "AddToDictionaryButton";
			this.AddToDictionaryButton.Size = new System.Drawing.Size(100, 23);
			this.AddToDictionaryButton.TabIndex = 6;
			this.AddToDictionaryButton.Text = "&Add to Dictionary";
			this.AddToDictionaryButton.Click += new System.EventHandler(this.AddToDictionaryButton_Click);
			// 
			// ChangeButton
			// 
			this.ChangeButton.Enabled = false;
			this.ChangeButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.ChangeButton.Location = new System.Drawing.Point(344, 144);
			this.ChangeButton.Name = "ChangeButton";
			this.ChangeButton.Size = new System.Drawing.Size(100, 23);
			this.ChangeButton.TabIndex = 7;
			this.ChangeButton.Text = "&Change";
			this.ChangeButton.Click += new System.EventHandler(this.ChangeButton_Click);
			// 
			// ChangeAllButton
			// 
			this.ChangeAllButton.Enabled = false;
			this.ChangeAllButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.ChangeAllButton.Location = new System.Drawing.Point(344, 173);
			this.ChangeAllButton.Name = "ChangeAllButton";
			this.ChangeAllButton.Size = new System.Drawing.Size(100, 23);
			this.ChangeAllButton.TabIndex = 8;
			this.ChangeAllButton.Text = "Change Al&l";
			this.ChangeAllButton.Click += new System.EventHandler(this.ChangeAllButton_Click);
			// 
			// IgnoreAll
			// 
			this.IgnoreAll.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.IgnoreAll.Location = new System.Drawing.Point(344, 58);
			this.IgnoreAll.Name = "IgnoreAll";
			this.IgnoreAll.Size = new System.Drawing.Size(100, 23);
			this.IgnoreAll.TabIndex = 5;
			this.IgnoreAll.Text = "I&gnore All";
			this.IgnoreAll.Click += new System.EventHandler(this.IgnoreAll_Click);
			// 
			// _CancelButton
			// 
			this._CancelButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this._CancelButton.Location = new System.Drawing.Point(344, 248);
			this._CancelButton.Name = "_CancelButton";
			this._CancelButton.Size = new System.Drawing.Size(100, 23);
			this._CancelButton.TabIndex = 10;
			this._CancelButton.Text = "Cancel";
			this._CancelButton.Click += new System.EventHandler(this._CancelButton_Click);
			// 
			// panel1
			// 
			this.panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.panel1.Controls.Add(this.NotInDictionary);
			this.panel1.Location = new System.Drawing.Point(8, 24);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(328, 91);
			this.panel1.TabIndex = 11;
			// 
			// NotInDictionary
			// 
			this.NotInDictionary.ContainingControl = this;
			this.NotInDictionary.Dock = System.Windows.Forms.DockStyle.Fill;
			this.NotInDictionary.Enabled = true;
			this.NotInDictionary.Location = new System.Drawing.Point(0, 0);
			this.NotInDictionary.OcxState = ((System.Windows.Forms.AxHost.State)(resources.GetObject("NotInDictionary.OcxState")));
			this.NotInDictionary.Size = new System.Drawing.Size(324, 87);
			this.NotInDictionary.TabIndex = 0;
			// 
			// SpellCheckerUI
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(448, 273);
			this.Controls.Add(this.panel1);
			this.Controls.Add(this._CancelButton);
			this.Controls.Add(this.ChangeAllButton);
			this.Controls.Add(this.ChangeButton);
			this.Controls.Add(this.AddToDictionaryButton);
			this.Controls.Add(this.IgnoreAll);
			this.Controls.Add(this.ActionButton);
			this.Controls.Add(this.SuggestionsLabel);
			this.Controls.Add(this.SuggestionList);
			this.Controls.Add(this.NotInDictionaryLabel);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "SpellCheckerUI";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Spell Checker";
			this.panel1.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.NotInDictionary)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		#region Event Handlers
		private void ActionButton_Click(object sender, EventArgs e)
		{
			// Need to override the standard ignore option to ignore even if the 
			// order of words returned doesn't match the input order.
			_ignoreOnce = true;
			// Go clears _ignoreOnce once the ignored word is found again.
			Go();
		}

		private void IgnoreAll_Click(object sender, EventArgs e)
		{
			// The list lives in the shared cache, so other dialogs using it skip the word too.
			_spellCheckerCache.AutoIgnoreList.Add(_currentWord);
			Go();
		}

		private void AddToDictionaryButton_Click(object sender, EventArgs e)
		{
			object myArray = null;
			_spellChecker.GetSelUserLexFile(ref myArray);
			short lexId = _spellChecker.GetLexId((string)myArray);
			// The user dictionary is closed while the word is added and reopened after, so this
			// session sees the new entry. OnRefreshDictionary then makes every subscribed dialog,
			// this one included, reopen it too.
			_spellChecker.CloseLex(_sid, _userLexId);
			_spellChecker.AddToLex(_spellChecker.GetSid(), lexId, _currentWord, SSCE_IGNORE_ACTION, null);
			_userLexId = SpellCheckerCache.OpenUserLex(_spellChecker, _sid);
			_spellCheckerCache.OnRefreshDictionary();

			Go();
		}

		private void ChangeButton_Click(object sender, EventArgs e)
		{
			string change = ((string)SuggestionList.SelectedItem);
			// This changes only the occurrence at _cursor, e.g. "a teh b" at 2 with "the" gives "a
			// the b". It relies on _cellText and _cursor set by ShowMisspelledWord.
			_cellText = _cellText.Remove(_cursor, _currentWord.Length);
			_cellText = _cellText.Insert(_cursor, change);
			_grid.Model[_row, _col].Text = _cellText;
			_grid.Refresh();
			Go();
		}

		private void ChangeAllButton_Click(object sender, EventArgs e)
		{
			string change = ((string)SuggestionList.SelectedItem);
			// Only the word at _cursor is changed here, not parts of longer words in this cell. Go
			// changes the word's other occurrences, as the spell checker finds them, through
			// _corrections.
			_cellText = _cellText.Remove(_cursor, _currentWord.Length);
			_cellText = _cellText.Insert(_cursor, change);
			_grid.Model[_row, _col].Text = _cellText;
			// Hashtable.Add throws on a duplicate key. Go replaces words already in _corrections
			// before showing them to the user.
			_corrections.Add(_currentWord, change);
			_grid.Refresh();
			Go();
		}

		private void _CancelButton_Click(object sender, EventArgs e)
		{
			Close();
		}
		#endregion

		#region Private Methods
		private void Go()
		{
			int beginCol = _col;
			int beginRow = _row;

			int rowCount = _grid.Model.RowCount;
			int colCount = _grid.Model.ColCount;

			if (_grid == null) return;
			if (_currentCellOnly)
			{
				// Just spell check the one cell.
				rowCount = beginRow + 1;
				colCount = beginCol + 1;
			}

			// _row and _col are left at the cell showing the misspelled word, so the next call to
			// Go resumes from that cell.
			for (_row = beginRow; _row < rowCount; _row++)
			{
				// Only the starting row begins at the remembered column. Later rows start at
				// column 0.
				if (_row != beginRow)
					beginCol = 0;

				for (_col = beginCol; _col < colCount; _col++)
				{
					if (SpellCheckerCache.ValidColumn(_col, CheckTheseColumns, _grid))
					{
						if (_checkTheseCellTypes.Contains(_grid.Model[_row, _col].CellType))
						{
							// Process the current cell
							Application.DoEvents();
							object o   = (_ignoreOnce && _row == beginRow && _col == beginCol) ? (object)_cursor.ToString() : null;
							object o2  = null;
							object o3  = null;
							bool retry = false;
							// Setting retry to true ends this loop and then leaves Go. The cell
							// text is read again on each pass, so replacements made below are
							// rechecked.
							while (!retry)
							{
								string tmp = _grid.Model[_row, _col].Text;
								// o carries the character position of the found word and o2 the
								// word itself. A negative result means failure, and the COMPLETE
								// bit means no more misspelled words in this text.
								int retVal = _spellChecker.CheckString(_sid, tmp, ref o, ref o2, ref o3);
								if (retVal < 0)
								{
									// The spell checker failed, so stop checking.
									retry = true;
								}
								else
								{
									// Finished examining the current cell.
									if ((retVal & COMPLETE) == COMPLETE)
										break;

									// Found a misspelled word in the current cell.
									if (_ignoreOnce && ((string)o2 == _currentWord))
									{
										// The ignore option failed because the order of the words doesn't match
										// the order of the input, so we need to adjust increment to between 
										// words before checking another word.
										o = ((int)Convert.ChangeType(o, typeof(int)) + o2.ToString().Length).ToString();
										_ignoreOnce = false;
									}
									else if (_corrections.Contains(o2))
									{
										// A word chosen for Change All earlier is replaced, where
										// the spell checker found it, in every later cell without
										// asking.
										int position = (int)Convert.ChangeType(o, typeof(int));
										tmp = tmp.Remove(position, ((string)o2).Length).Insert(position, (string)(_corrections[o2]));
										_grid.Model[_row, _col].Text = tmp;
										_grid.Refresh();
										retry = false;
									}
									else if (_spellCheckerCache.AutoIgnoreList.Contains((string)o2))
									{
										// If it's on the ignore list, just continue the search.
										o = ((int)Convert.ChangeType(o, typeof(int)) + o2.ToString().Length).ToString();
									}
									else
									{
										// Found a misspelled word that hasn't been chosen ignore or 
										// change all yet, so show user the current string and give 
										// suggestions.
										ShowMisspelledWord(tmp, o2.ToString(), (int)o);
										// Moves the current cell to the word without starting an
										// edit.
										_grid.CurrentCell.SetCurrentCellNoActivate(_row, _col);
										_grid.ScrollCellInView(_row, _col);
										UpdateSuggestionList(o2.ToString());
										_grid.Refresh();
										retry = true;
										return;
									}
								}
							}
							if (retry)
								return;
						}
					}
				}
			}
			// All cells to be checked have been checked.
			if (_currentCellOnly)
			{
				DialogResult toAll = MessageBox.Show(
					StringTable.GetString("FinishedCheckingCell"),
					StringTable.GetString("SpellCheckComplete"),
					MessageBoxButtons.YesNo,
					MessageBoxIcon.Question,
					MessageBoxDefaultButton.Button1);
				if (toAll == DialogResult.Yes)
				{
					// Continues over the whole grid from the cell after the one just checked.
					_currentCellOnly = false;
					_row = beginRow;
					_col = beginCol + 1;
					Go();
				}
			}
			else
			{
				MessageBox.Show(StringTable.GetString("SpellCheckComplete"));
				Close();
			}
		}

		/// <summary>
		/// Populates the UI control with spelling suggestions from the spell checker
		/// control.
		/// </summary>
		/// <param name="word"></param>
		private void UpdateSuggestionList(string word)
		{
			// The engine fills up to 5 suggestions. Null slots are skipped.
			object[] myArray = new object[5];
			object[] wts = new object[5];
			object o1 = myArray;
			object o2 = wts;
			_spellChecker.Suggest(_sid, word, 50, ref o1, ref o2, 5);  //get the suggestion list
			int selectedIndex = SuggestionList.SelectedIndex;
			SuggestionList.Items.Clear();
			foreach (string item in (object[])o1)
			{
				if (item != null)
				{
					SuggestionList.Items.Add(item);
				}
			}

			// The previous index is kept while it is still in range. An index of -1 keeps the list
			// unselected, so the change buttons stay disabled.
			if (selectedIndex < SuggestionList.Items.Count)
				SuggestionList.SelectedIndex = selectedIndex;
			else if (SuggestionList.Items.Count > 0)
				SuggestionList.SelectedIndex = 0;
		}

		/// <summary>
		/// Uses HTML to highlight the misspelled word in the current cell's context.
		/// Figures out what to highlight red by using the cursor position.
		/// </summary>
		/// <param name="context">The current cell's text</param>
		/// <param name="word">The current misspelled word</param>
		/// <param name="cursor">The character position of the misspelled word within the current cell's text</param>
		private void ShowMisspelledWord(string context, string word, int cursor)
		{
			_currentWord = word;
			_cellText = context;
			_cursor = cursor;
			mshtml.IHTMLDocument2 htmlDoc = (mshtml.IHTMLDocument2)this.NotInDictionary.Document;

			string html = "<div style='font-family:ms sans serif;font-size=90%'>";

			// This requires cursor + word.Length to be at most the length of context, or Substring
			// throws.
			string beginning = context.Substring(0, cursor);
			string ending = context.Substring(cursor + word.Length);

			// The cell text is HTML-encoded so that markup in a cell is shown as text.
			html += string.Format("{0}<label style='text-decoration:underline;color:red;font-family:ms sans serif;font-size=100%'>{1}</label>{2}",
				System.Net.WebUtility.HtmlEncode(beginning),
				System.Net.WebUtility.HtmlEncode(word),
				System.Net.WebUtility.HtmlEncode(ending));

			htmlDoc.body.innerHTML = html;
		}
		#endregion

		/// <summary>
		/// Enables the change buttons only while a suggestion is selected.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void SuggestionList_SelectedIndexChanged(object sender, EventArgs e)
		{
			// The change handlers cast SelectedItem, so they are enabled only while an item is
			// selected.
			if (SuggestionList.SelectedIndex != -1)
			{
				ChangeButton.Enabled = true;
				ChangeAllButton.Enabled = true;
			}
			else
			{
				ChangeButton.Enabled = false;
				ChangeAllButton.Enabled = false;
			}
		}

		private void SpellCheckerUI_Closed(object sender, EventArgs e)
		{
			_spellCheckerCache.RefreshDictionary -= new SpellCheckerCache.RefreshDictionaryHandler(_spellCheckerCache_OnRefreshDictionary);
			// The dictionaries are closed before their session, and the temporary page is removed
			// last.
			foreach (short lexId in _lexIds)
				_spellChecker.CloseLex(_sid, lexId);
			_spellChecker.CloseLex(_sid, _userLexId);
			_spellChecker.CloseSession(_sid);
			File.Delete(_tempFile);
		}

		private void _spellCheckerCache_OnRefreshDictionary()
		{
			_spellChecker.CloseLex(_sid, _userLexId);
			_userLexId = SpellCheckerCache.OpenUserLex(_spellChecker, _sid);
		}
	}
}
