using System;
using System.Collections.Specialized;
using System.Drawing;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Syncfusion.Windows.Forms.Grid;
using Sage.AOF;

namespace Sage.Windows.Forms.AOF
{
    /// <summary>
    /// Summary description for ReplacePanel.
    /// </summary>
    internal class ReplacePanel : System.Windows.Forms.UserControl, ITabPage
    {
        private System.Windows.Forms.Button FindNext;
        private System.Windows.Forms.CheckBox MatchCase;
        private System.Windows.Forms.ComboBox SearchCombo;
        private System.Windows.Forms.ComboBox MatchCombo;
        private System.Windows.Forms.ComboBox LookinCombo;
        private System.Windows.Forms.TextBox FindTextBox;
        private System.Windows.Forms.TextBox ReplaceText;
        private System.Windows.Forms.Button ReplaceOnce;
        private System.Windows.Forms.Button ReplaceAll;
        private System.Windows.Forms.Button _CancelButton;
        private System.Windows.Forms.Label ReplaceLabel;
        private System.Windows.Forms.Label SearchLabel;
        private System.Windows.Forms.Label MatchLabel;
        private System.Windows.Forms.Label LookinLabel;
        private System.Windows.Forms.Label FindWhatLabel;
        private System.ComponentModel.Container components = null;

        private bool _findMode = false;
        private GridDataBoundGrid _grid = null;
        private GridUtility _gridUtility = new GridUtility();
        private ITabHost _host = null;
        private System.Collections.Hashtable _columnNameToIndexHash = null;
        /// <summary>
        /// True while code sets LookinCombo.Text. LookinCombo_SelectedIndexChanged then shows no
        /// message and leaves the grid selection alone.
        /// </summary>
        private bool _gridSetting = false;
        private IGridFindReplaceDialogSink _findEngine = null;
        private StringCollection _controlColumns = null;
        private GridRangeInfoList _list = null;
        private int _currentRange = 0;
        /// <summary>
        /// Counts how often Prepare has set up a range from _list, starting at -1.
        /// DetermineFinishedState reads it: -1 or 1 ends the search at the start cell, and 0
        /// repeats it.
        /// </summary>
        private int _looped = -1;
        /// <summary>
        /// Cells visited in the current selection range, keyed "col,row", e.g. "3,12". A key seen a
        /// second time means the find engine has cycled inside this range, so Complete moves on to
        /// the next range.
        /// </summary>
        private System.Collections.Hashtable _seenThese = new System.Collections.Hashtable();
        /// <summary>
        /// The first DisplayingPage skips restoring LookInText, so the value UpdateLookinCombo
        /// chose from the grid's selection in Initialize stands. Later displays restore the saved
        /// value.
        /// </summary>
        private bool _delay = true; // NOTE: Used to force recalculate of ComboBox items
        private Timer _updateButtonsTimer = new Timer();
        /// <summary>
        /// Set while a replace runs. If a replaced value fails in the cell, the timer then rejects
        /// the edit and shows a tooltip instead of only disabling the buttons.
        /// </summary>
        private bool _executingReplaceAll = false;
        private Interop.HoverTool.ToolTipClass _toolTip = new Interop.HoverTool.ToolTipClass();


        /// <summary>
        /// grid must not be null. The constructor subscribes to its events before Initialize can
        /// check it.
        /// </summary>
        public ReplacePanel(GridDataBoundGrid grid, StringCollection controlColumns)
        {
            // Keep track of the grid to copy selections from and find/replace
            _grid = grid;
            _controlColumns = controlColumns;
            _gridUtility.Grid = _grid;

            // Setup our update timer because we are a replace panel and need to check for errors if the user
            // edits the grid directly (Makes our logic easier).  (See _updateButtonsTimer_Tick method for further info)
            _updateButtonsTimer.Interval = 50;
            _updateButtonsTimer.Tick += new EventHandler(_updateButtonsTimer_Tick);
            _updateButtonsTimer.Start();

            // Watch for a cell change (The Grid can change cells all by itself without an invocation)
            _grid.CurrentCellMoved += new GridCurrentCellMovedEventHandler(_grid_CurrentCellMoved);

            // Support BalloonType
            _toolTip.BalloonType = Interop.HoverTool.BALLOON_TYPE.BALLOON_TYPE_WINDOWS;
            _toolTip.IconType = Interop.HoverTool.ICON_TYPE.ICON_TYPE_INFO;

            // NOTE: I should never get a null reference to the grid passed in thanks to Show
            // and Show(form) -- so, no worry about null reference here.
            //
            InitializeComponent();
            FindTextBox.Select();

            // Watch for any changes to the grid
            _grid.Model.SelectionChanged += new GridSelectionChangedEventHandler (Model_SelectionChanged);
        }

        /// <summary>
        /// Must be set before Initialize, which hides the replace controls only once.
        /// </summary>
        public bool FindMode
        {
            get
            {
                return _findMode;
            }
            set
            {
                _findMode = value;
            }
        }
        #region Component Designer generated code

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                _updateButtonsTimer.Stop();
                _updateButtonsTimer.Dispose();
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this._CancelButton = new System.Windows.Forms.Button();
            this.FindNext = new System.Windows.Forms.Button();
            this.MatchCase = new System.Windows.Forms.CheckBox();
            this.SearchCombo = new System.Windows.Forms.ComboBox();
            this.SearchLabel = new System.Windows.Forms.Label();
            this.MatchCombo = new System.Windows.Forms.ComboBox();
            this.MatchLabel = new System.Windows.Forms.Label();
            this.LookinCombo = new System.Windows.Forms.ComboBox();
            this.LookinLabel = new System.Windows.Forms.Label();
            this.FindTextBox = new System.Windows.Forms.TextBox();
            this.FindWhatLabel = new System.Windows.Forms.Label();
            this.ReplaceLabel = new System.Windows.Forms.Label();
            this.ReplaceText = new System.Windows.Forms.TextBox();
            this.ReplaceOnce = new System.Windows.Forms.Button();
            this.ReplaceAll = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // _CancelButton
            // 
            this._CancelButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this._CancelButton.Location = new System.Drawing.Point(392, 176);
            this._CancelButton.Name = "_CancelButton";
            this._CancelButton.TabIndex = 15;
            this._CancelButton.Text = "Cancel";
            this._CancelButton.Click += new System.EventHandler(this._CancelButton_Click);
            // 
            // FindNext
            // 
            this.FindNext.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.FindNext.Location = new System.Drawing.Point(312, 176);
            this.FindNext.Name = "FindNext";
            this.FindNext.TabIndex = 14;
            this.FindNext.Text = "&Find Next";
            this.FindNext.Click += new System.EventHandler(this.FindNext_Click);
            // 
            // MatchCase
            // 
            this.MatchCase.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.MatchCase.Location = new System.Drawing.Point(376, 134);
            this.MatchCase.Name = "MatchCase";
            this.MatchCase.Size = new System.Drawing.Size(96, 24);
            this.MatchCase.TabIndex = 11;
            this.MatchCase.Text = "Match &case";
            // 
            // SearchCombo
            // 
            this.SearchCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.SearchCombo.Items.AddRange(new object[] {
                                                              "Down",
                                                              "Up"});
            this.SearchCombo.Location = new System.Drawing.Point(112, 134);
            this.SearchCombo.Name = "SearchCombo";
            this.SearchCombo.Size = new System.Drawing.Size(254, 21);
            this.SearchCombo.TabIndex = 10;
            this.SearchCombo.SelectedIndexChanged += new System.EventHandler(this.SearchCombo_SelectedIndexChanged);
            // 
            // SearchLabel
            // 
            this.SearchLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.SearchLabel.Location = new System.Drawing.Point(24, 140);
            this.SearchLabel.Name = "SearchLabel";
            this.SearchLabel.Size = new System.Drawing.Size(56, 16);
            this.SearchLabel.TabIndex = 9;
            this.SearchLabel.Text = "&Search:";
            // 
            // MatchCombo
            // 
            this.MatchCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.MatchCombo.Items.AddRange(new object[] {
                                                            "Part of field",
                                                            "Whole field"});
            this.MatchCombo.Location = new System.Drawing.Point(112, 102);
            this.MatchCombo.Name = "MatchCombo";
            this.MatchCombo.Size = new System.Drawing.Size(254, 21);
            this.MatchCombo.TabIndex = 8;
            // 
            // MatchLabel
            // 
            this.MatchLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.MatchLabel.Location = new System.Drawing.Point(24, 107);
            this.MatchLabel.Name = "MatchLabel";
            this.MatchLabel.Size = new System.Drawing.Size(68, 15);
            this.MatchLabel.TabIndex = 7;
            this.MatchLabel.Text = "&Match: ";
            // 
            // LookinCombo
            // 
            this.LookinCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.LookinCombo.Location = new System.Drawing.Point(112, 73);
            this.LookinCombo.Name = "LookinCombo";
            this.LookinCombo.Size = new System.Drawing.Size(254, 21);
            this.LookinCombo.TabIndex = 6;
            this.LookinCombo.SelectedIndexChanged += new System.EventHandler(this.LookinCombo_SelectedIndexChanged);
            // 
            // LookinLabel
            // 
            this.LookinLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.LookinLabel.Location = new System.Drawing.Point(24, 78);
            this.LookinLabel.Name = "LookinLabel";
            this.LookinLabel.Size = new System.Drawing.Size(63, 14);
            this.LookinLabel.TabIndex = 5;
            this.LookinLabel.Text = "&Look in:";
            // 
            // FindTextBox
            // 
            this.FindTextBox.Location = new System.Drawing.Point(112, 17);
            this.FindTextBox.Name = "FindTextBox";
            this.FindTextBox.Size = new System.Drawing.Size(352, 20);
            this.FindTextBox.TabIndex = 0;
            this.FindTextBox.Text = "";
            // 
            // FindWhatLabel
            // 
            this.FindWhatLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.FindWhatLabel.Location = new System.Drawing.Point(24, 22);
            this.FindWhatLabel.Name = "FindWhatLabel";
            this.FindWhatLabel.Size = new System.Drawing.Size(72, 16);
            this.FindWhatLabel.TabIndex = 1;
            this.FindWhatLabel.Text = "Fi&nd What:";
            // 
            // ReplaceLabel
            // 
            this.ReplaceLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ReplaceLabel.Location = new System.Drawing.Point(24, 48);
            this.ReplaceLabel.Name = "ReplaceLabel";
            this.ReplaceLabel.Size = new System.Drawing.Size(80, 15);
            this.ReplaceLabel.TabIndex = 3;
            this.ReplaceLabel.Text = "Replace &With:";
            // 
            // ReplaceText
            // 
            this.ReplaceText.Location = new System.Drawing.Point(112, 45);
            this.ReplaceText.Name = "ReplaceText";
            this.ReplaceText.Size = new System.Drawing.Size(352, 20);
            this.ReplaceText.TabIndex = 4;
            this.ReplaceText.Text = "";
            // 
            // ReplaceOnce
            // 
            this.ReplaceOnce.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ReplaceOnce.Location = new System.Drawing.Point(152, 176);
            this.ReplaceOnce.Name = "ReplaceOnce";
            this.ReplaceOnce.TabIndex = 12;
            this.ReplaceOnce.Text = "Replace";
            this.ReplaceOnce.Click += new System.EventHandler(this.ReplaceOnce_Click);
            // 
            // ReplaceAll
            // 
            this.ReplaceAll.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ReplaceAll.Location = new System.Drawing.Point(232, 176);
            this.ReplaceAll.Name = "ReplaceAll";
            this.ReplaceAll.TabIndex = 13;
            this.ReplaceAll.Text = "Replace All";
            this.ReplaceAll.Click += new System.EventHandler(this.ReplaceAll_Click);
            // 
            // ReplacePanel
            // 
            this.Controls.Add(this.ReplaceAll);
            this.Controls.Add(this.ReplaceOnce);
            this.Controls.Add(this.ReplaceText);
            this.Controls.Add(this.ReplaceLabel);
            this.Controls.Add(this._CancelButton);
            this.Controls.Add(this.FindNext);
            this.Controls.Add(this.MatchCase);
            this.Controls.Add(this.SearchCombo);
            this.Controls.Add(this.SearchLabel);
            this.Controls.Add(this.MatchCombo);
            this.Controls.Add(this.MatchLabel);
            this.Controls.Add(this.LookinCombo);
            this.Controls.Add(this.LookinLabel);
            this.Controls.Add(this.FindTextBox);
            this.Controls.Add(this.FindWhatLabel);
            this.Name = "ReplacePanel";
            this.Size = new System.Drawing.Size(480, 208);
            this.ResumeLayout(false);

        }
        #endregion
        #endregion
        #region ITabPage Members

        public void Initialize(ITabHost host, object param)
        {
            // Keep track of host for on the fly changes
            _host = host;
            SearchCombo.Text = StringTable.GetString("Down");
            MatchCombo.Text = StringTable.GetString("PartOfField");
            LookinCombo.Items.Add(StringTable.GetString("Selection"));
            LookinCombo.Items.Add(StringTable.GetString("EntireTable"));

            // Check if we're in Find Mode
            if (_findMode)
            {
                ReplaceText.Visible = false;
                ReplaceOnce.Visible = false;
                ReplaceAll.Visible = false;
                ReplaceLabel.Visible = false;
            }

            // If the grid isn't null...
            if (_grid != null)
            {
                _columnNameToIndexHash = new System.Collections.Hashtable();

                // Enumerate through each one of the columns in the grid
                foreach (GridBoundColumn column in _grid.GridBoundColumns)
                {
                    // Skip over any control columns
                    if (_controlColumns == null || (_controlColumns != null && !_controlColumns.Contains(column.MappingName)))
                    {
                        // Keep track of the relation between headers and mapping names
                        _columnNameToIndexHash.Add(column.HeaderText, column.MappingName);

                        // Add our combo items for display purposes...
                        LookinCombo.Items.Add(column.HeaderText);
                    }
                }

                // Keep track of our Find/Replace implementation
                _findEngine = new GridFindReplaceDialogSink(_grid);

                // Determine what is selected in the grid (if anything) and set our combo accordingly
                UpdateLookinCombo();

                // Keep track of the current selections in the grid
                _list = _grid.Selections.Ranges.Clone();
                _currentRange = 0;
                _seenThese.Clear();
            }
            else
            {
                // Initialize requires a grid. There is nothing to search without one.
                throw new ArgumentException ("Invalid grid object specified.");
            }
        }

        public void DisplayingPage()
        {
            // Set up our settings.
            if (_host != null)
            {
                // Restoring values must not trigger the combo handler's message or selection
                // changes.
                _gridSetting = true;
                // A property the host has never stored reads as an empty string.
                FindTextBox.Text = _host.GetProperty("FindText") == null ? "" : _host.GetProperty("FindText").ToString();
                ReplaceText.Text = _host.GetProperty("ReplaceText") == null ? "" : _host.GetProperty("ReplaceText").ToString();
                MatchCombo.Text = _host.GetProperty("MatchText") == null ? "" : _host.GetProperty("MatchText").ToString();
                SearchCombo.Text = _host.GetProperty("SearchText") == null ? "" : _host.GetProperty("SearchText").ToString();
                if (_delay == false)
                {
                    LookinCombo.Text = _host.GetProperty("LookInText") == null ? "" : _host.GetProperty("LookInText").ToString();
                }
                _gridSetting = false;
                _delay = false;
            }

            Show();
        }
        
        public void HidingPage()
        {
            // Save our settings
            _host.SetProperty ("FindText", FindTextBox.Text);
            _host.SetProperty ("ReplaceText", ReplaceText.Text);
            _host.SetProperty ("MatchText", MatchCombo.Text);
            _host.SetProperty ("SearchText", SearchCombo.Text);
            _host.SetProperty ("LookInText", LookinCombo.Text);
        }

        public Control GetControl()
        {
            return this;
        }

        #endregion

        // Whenever the selection in the grid changes, WE MUST reflect that change on our own.
        private void Model_SelectionChanged(object sender, GridSelectionChangedEventArgs e)
        {
            // NOTE: Syncfusion is crap for interior widget selections because they don't reflect them.
            // so, if we are the active form, ignore this whole thing...
            if (Form.ActiveForm == TopLevelControl)
            {
                return; // ignore ourselves
            }

            GridSelectionState state = _gridUtility.CheckState();
            if (state == GridSelectionState.OneColumn)
            {
                // Row 0 holds the header text, which matches the combo items added from HeaderText
                // in Initialize.
                string combo = _grid[0, _gridUtility.GetSelectedColumn()].Text;
                if (LookinCombo.Text != combo)
                {
                    _gridSetting = true;
                    LookinCombo.Text = combo;
                    _gridSetting = false;
                }
            }
            else
            {
                _gridSetting = true;
                LookinCombo.Text = StringTable.GetString("Selection");
                _gridSetting = false;
                // A new user selection restarts the range walk from its first range.
                _list = _grid.Selections.Ranges.Clone();
                _currentRange = 0;
                _seenThese.Clear();
            }
            _looped = -1;
        }

        private void LookinCombo_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            // If there are no grid selections, fallback to entire table
            if (LookinCombo.Text == StringTable.GetString("Selection") &&
                _grid.Selections.Ranges.Count == 0)
            {
                LookinCombo.Text = StringTable.GetString("EntireTable");
                if (!_gridSetting)
                {
                    System.Windows.Forms.MessageBox.Show(StringTable.GetString("SelectCellInGrid"), StringTable.GetString("FindReplaceTitle"));
                }
            }

            // NOTE: we typically don't want to go through this if the grid is just changing
            // due to its own selections etc...
            //
            if (_gridSetting)
            {
                return;
            }

            // Get out if there is no grid reference...
            if (_grid == null)
            {
                return;
            }

            // Are we wanting to find/replace on the entire table?
            if (LookinCombo.Text == StringTable.GetString("EntireTable"))
            {
                // Clear the grid and set the state back...
                _grid.Selections.Clear(true);
                _grid.Refresh();
            }

            // Are we wanting to find/replace against a single column?
            else if (LookinCombo.Text != StringTable.GetString("Selection"))
            {
                // Map the column header to its column index
                int columnIndex = _grid.DataBoundGridModel.NameToColIndex((string)_columnNameToIndexHash[LookinCombo.Text]);

                // Select a range column
                _grid.Selections.Clear(true);
                GridRangeInfo range = GridRangeInfo.Col(columnIndex);
                _grid.Selections.SelectRange(range, true);
                // Putting the current cell on the header row makes the column search start at its
                // top.
                _grid.CurrentCell.SetCurrentCellNoActivate(0, columnIndex);
                _grid.CurrentCell.ScrollInView();
                _grid.Refresh();
            }

            // Regardless of the choice, reset the begun levels so we start back at the top beginning otherwise
            // we may start in the middle of the table depending upon their selections
            _looped = -1;
        }

        private void SearchCombo_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            _seenThese.Clear();
        }

        private void FindNext_Click(object sender, System.EventArgs e)
        {
            _toolTip.Hide();

            GridFindTextOptions flags = GridFindTextOptions.None;
            DetermineSearchCriteria (ref flags);
            if (_findEngine != null)
            {
                Prepare();
                // Start cell, taken before Find moves the current cell, so DetermineFinishedState
                // can tell whether the search came back to it.
                int r = _grid.CurrentCell.RowIndex;
                int c = _grid.CurrentCell.ColIndex;
                _findEngine.Find(new GridFindReplaceEventArgs (FindTextBox.Text, ReplaceText.Text, flags, null));
                Complete();

                // Determine if we have wrapped around all the way (it meets our finish criteria)...
                if (DetermineFinishedState (r , c))
                {
                    // Repeats only while DetermineFinishedState returns true, which is when
                    // _looped is 0 and the start cell was reached again.
                    FindNext_Click (sender, e); // Tail recursion until we have met all the criteria...
                }
            }
        }

        private void ReplaceOnce_Click(object sender, System.EventArgs e)
        {
            _toolTip.Hide();
            GridFindTextOptions flags = GridFindTextOptions.None;
            DetermineSearchCriteria(ref flags);
            if (_findEngine != null)
            {
                _executingReplaceAll = true;
                Prepare();
                int r = _grid.CurrentCell.RowIndex;
                int c = _grid.CurrentCell.ColIndex;

                // Check to see if the text in the grid is equal first.
                if (MatchCombo.Text == StringTable.GetString("WholeField"))
                {
                    // Whole-field replace compares ignoring case unless MatchCase is checked.
                    if (string.Compare(_grid.Model[_grid.CurrentCell.RowIndex, _grid.CurrentCell.ColIndex].Text, FindTextBox.Text, !MatchCase.Checked) == 0)
                    {
                        _grid.Model[_grid.CurrentCell.RowIndex, _grid.CurrentCell.ColIndex].Text = ReplaceText.Text;
                    }
                }
                else
                {
                    // Replaces every occurrence in the cell, ignoring case unless MatchCase is
                    // checked, e.g. "abab" with "ab" to "x" gives "xx". The current cell is changed
                    // before Find moves on.
                    _grid.Model[_grid.CurrentCell.RowIndex, _grid.CurrentCell.ColIndex].Text = MatchCase.Checked
                        ? _grid.Model[_grid.CurrentCell.RowIndex, _grid.CurrentCell.ColIndex].Text.Replace (FindTextBox.Text, ReplaceText.Text)
                        : Regex.Replace(_grid.Model[_grid.CurrentCell.RowIndex, _grid.CurrentCell.ColIndex].Text, Regex.Escape(FindTextBox.Text), ReplaceText.Text.Replace("$", "$$"), RegexOptions.IgnoreCase);
                }

                _findEngine.Find(new GridFindReplaceEventArgs(FindTextBox.Text, ReplaceText.Text, flags, null));

                // Determine what the next action to take is...
                Complete();

                // Determine if we have wrapped around all the way (it meets our finish criteria)...
                if (DetermineFinishedState (r , c))
                {
                    ReplaceOnce_Click (sender, e); // Tail recursion until we have met all the criteria...
                }

                _executingReplaceAll = false;
            }
        }

        private void ReplaceAll_Click(object sender, System.EventArgs e)
        {
            _toolTip.Hide();
            // Check the state of the grid...(If we are in one column, that results in the Entire Table all the time anyway)
            GridFindTextOptions flags = GridFindTextOptions.None;
            DetermineSearchCriteria(ref flags);
            if (_findEngine != null)
            {
                _executingReplaceAll = true;
                // Groups every cell change into one command stack transaction, so one undo reverts
                // the whole Replace All.
                _grid.Model.CommandStack.BeginTrans ("replace all");

                // If I have a select grid area, I must do one at a time...
                if (LookinCombo.Text == StringTable.GetString("Selection"))
                {
                    // Each pass places one range from _list in the grid selection through Prepare.
                    for (_currentRange = 0; _currentRange < _list.Count; _currentRange++)
                    {
                        _seenThese.Clear();
                        Prepare();
                        _findEngine.ReplaceAll (new GridFindReplaceEventArgs(FindTextBox.Text, ReplaceText.Text, flags, null));
                    }
                    _currentRange = 0;
                    _seenThese.Clear();
                    _looped = -1;
                }
                else
                {
                    _findEngine.ReplaceAll (new GridFindReplaceEventArgs(FindTextBox.Text, ReplaceText.Text, flags, null));
                }

                _grid.Model.CommandStack.CommitTrans();
                System.Windows.Forms.MessageBox.Show(StringTable.GetString("ReplaceAllComplete"), StringTable.GetString("FindReplaceTitle"));
                _executingReplaceAll = false;
            }
        }

        private void _CancelButton_Click(object sender, System.EventArgs e)
        {
            _toolTip.Hide();
            // _CancelButton should close UserControl host as its default action...
            ((Form)TopLevelControl).Close();
        }

        private void _updateButtonsTimer_Tick(object sender, System.EventArgs e)
        {
            // Determine if we have an exception pending (without this, it results in exceptions being thrown
            // on the event calls -- which we don't want all the time...
            if (_grid != null)
            {
                // A pending edit error on the current cell disables searching until the current
                // cell moves (see _grid_CurrentCellMoved).
                if (_grid.CurrentCell.Exception != null)
                {
                    ReplaceAll.Enabled = false;
                    ReplaceOnce.Enabled = false;
                    FindNext.Enabled = false;

                    if (_executingReplaceAll)
                    {
                        // Drop the setting of the exception..
                        _grid.CurrentCell.Exception = null;
                        // Puts the cell back to its value before the failed replace.
                        _grid.CurrentCell.RejectChanges();
                        _executingReplaceAll = false;
                        ReplaceAll.Enabled = true;
                        ReplaceOnce.Enabled = true;
                        FindNext.Enabled = true;
                        System.Drawing.Point pt = PointToScreen(FindNext.Location);
                        _toolTip.SetTip(StringTable.GetString("ErrorInReplaceOperation"));
                        _toolTip.ShowX = 1;
                        // The tip stays up for 2000 ms at the Find Next button.
                        _toolTip.Show(pt.X, pt.Y, 2000, 0, (int)Handle);
                        return;
                    }
                }
            }
        }

        // We must watch for cell changes because the GRID will perform some movement depending upon events
        // that can occur inside of itself as well -- like double clicking on a cell which loads the IUP (It will change
        // the current cell which is highly annoying when in Find/Replace mode because you might double click the
        // cell to load the IUP rather than type it in the grid) and the entire find and replace basically disappears.
        // So, watch for it...
        private void _grid_CurrentCellMoved(object sender, GridCurrentCellMovedEventArgs e)
        {
            // We want to reenable our search buttons if they are disabled because we
            // previously hit an exception...
            if (!ReplaceAll.Enabled)
            {
                ReplaceAll.Enabled = true;
                ReplaceOnce.Enabled = true;
                FindNext.Enabled = true;
            }
        }

        #region Helper methods

        private void DetermineSearchCriteria(ref GridFindTextOptions options)
        {
            // Are we going in an upwards direction or in a downward direction
            if (SearchCombo.Text == StringTable.GetString("Up"))
            {
                // Without SearchUp the engine searches downward.
                options |= GridFindTextOptions.SearchUp; // SearchUp is Syncfusion's internal representation of en Up/Down (quite frankly, it is confusing)
            }

            // Check to see if we are doing a feature for selection or entire table
            if (LookinCombo.Text == StringTable.GetString("Selection"))
            {
                options |= GridFindTextOptions.SelectionOnly;
            }
            else if (LookinCombo.Text == StringTable.GetString("EntireTable"))
            {
                options |= GridFindTextOptions.WholeTable;
            }
            else
            {
                _gridUtility.CheckState();
                // Keeps the row and moves the current cell into the selected column so ColumnOnly
                // searches that column. CheckState runs before GetSelectedColumn, as in the other
                // callers.
                _grid.CurrentCell.SetCurrentCellNoActivate(_grid.CurrentCell.RowIndex, _gridUtility.GetSelectedColumn());
                options |= GridFindTextOptions.ColumnOnly;
            }

            // Decide if we are going to perform a match case or not
            if (MatchCase.Checked == true)
            {
                options |= GridFindTextOptions.MatchCase;
            }

            // Check if we have to perform a match whole word (or part of it)
            if (MatchCombo.Text == StringTable.GetString("WholeField"))
            {
                options |= GridFindTextOptions.WholeCell;
            }
        }

        private void UpdateLookinCombo()
        {
            // NOTE: We must disable the firing of any SelectedIndexChanged event on the LookInCombo
            // because we really don't want to be processing a load as it were -- but where the grid
            // can ultimately reflect the combo box....
            //
            _gridSetting = true;
            GridSelectionState state = _gridUtility.CheckState();
            if (state == GridSelectionState.OneColumn)
            {
                string combo = _grid[0, _gridUtility.GetSelectedColumn()].Text;
                if (LookinCombo.Text != combo)
                {
                    LookinCombo.Text = combo;
                }
            }
            else if (_grid.Selections.Ranges.Count > 0)
            {
                LookinCombo.Text = StringTable.GetString("Selection");
            }
            else
            {
                LookinCombo.Text = StringTable.GetString("EntireTable");
            }
            _gridSetting = false;
        }

        private void Prepare()
        {
            // NOTE: we have a problem where when we step through finding the same cells again in the same
            // range and eventually come upon an end (in our emulation), we must move on to checking the next
            // range...
            if (LookinCombo.Text != StringTable.GetString("Selection"))
            {
                return;
            }

            // The range is only copied into the grid selection and the current cell reset when no
            // cell has been seen yet. Otherwise the engine continues from where it stopped in the
            // current range.
            if (_seenThese.Count== 0)
            { 
                _grid.Selections.Clear();
                _grid.Selections.Ranges.Add ((GridRangeInfo) _list[_currentRange].Clone());
                int r, c;
                _list[_currentRange].GetFirstCell (out r, out c);
                _grid.CurrentCell.SetCurrentCellNoActivate(r, c);
                _grid.CurrentCell.ScrollInView();
                _grid.Refresh();
                _looped ++;
            }
        }

        private void Complete()
        {
            // NOTE: We must check our range setup and any PREVIOUS coordinates we spanned to place
            // ourselves back in "query" mode (especially in a rect selection mode).
            if (LookinCombo.Text != StringTable.GetString("Selection"))
            {
                return;
            }

            // Keep track of the cells we've seen before...
            if (!_seenThese.Contains (string.Format("{0},{1}", _grid.CurrentCell.ColIndex , _grid.CurrentCell.RowIndex)))
            {
                _seenThese.Add (string.Format("{0},{1}", _grid.CurrentCell.ColIndex, _grid.CurrentCell.RowIndex), true);
            }
            else
            {
                //  Next set to query...
                if (_currentRange + 1 < _list.Count)
                {
                    _grid.Selections.Clear();
                    _grid.Selections.Ranges.Add ((GridRangeInfo) _list[++_currentRange].Clone());
                }
                else
                {
                    _seenThese.Clear();
                    _currentRange = 0;
                    _grid.Selections.Clear();
                    _grid.Selections.Ranges.Add ((GridRangeInfo) _list[_currentRange].Clone());
                }

                // IF we ever have a situation where we select a bunch of rows for example and cycle that selection while
                // in the COLUMN confinement, we need to also restart our column confinement back at the first grid column.
                int r, c;
                _list[_currentRange].GetFirstCell (out r, out c);
                _grid.CurrentCell.SetCurrentCellNoActivate(r, c);
                _grid.CurrentCell.ScrollInView();
                _grid.Refresh();

                _seenThese.Clear();
            }
        }


        /// <summary>
        /// Checks to see if the current row and column is the same as the one we started at accounting for the fact that
        /// we could have looped around back to this cell.
        /// </summary>
        /// <param name="row">Row to check</param>
        /// <param name="col">Column to check</param>
        /// <returns>True if we should find/replace again or false if we are done</returns>
        private bool DetermineFinishedState(int row, int col)
        {
            bool value = false;
            int curRow = _grid.CurrentCell.RowIndex;
            int curCol = _grid.CurrentCell.ColIndex;

            // Check for grid coordinates being the same and that we typically looped around a couple of times...
            if (curRow == row && curCol == col && (_looped == 1 || _looped == -1))
            {
                // BUGFIX: (If we just went through the whole thing once, we've done the search... otherwise we would be stuck
                // in an infinite loop when trying to replace with the same value as what we find in the table).
                System.Windows.Forms.MessageBox.Show(StringTable.GetString("FindReplaceComplete"), StringTable.GetString("FindReplaceTitle"));
                return value;
            }

            // Check again...
            if (curRow == row && curCol == col && _looped == 0)
            {
                Complete();
                value = true;
            }

            return value;
        }
        #endregion
    }
}
