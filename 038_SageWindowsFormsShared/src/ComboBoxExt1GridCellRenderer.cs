/*
 * Hosts one drop-down combo control inside grid cells. The renderer creates a single combo in its
 * constructor and keeps it hidden as a child of the grid; on edit it moves the combo over the
 * current cell, sizes it and shows it. Values flow from the cell style into the combo in
 * InitializeControl, back out through ControlValue in the combo's event handlers, and into the
 * cell's CellValue in OnSaveChanges. Combo event subscriptions and an application-wide message
 * filter are attached on activation or begin-edit and detached on deactivation. Cells not being
 * edited are painted as text beside a flat drop-down button.
 */
namespace Sage.Windows.Forms.Shared
{
    using System;
    using System.Diagnostics;
    using System.Drawing;
    using System.Runtime.InteropServices;
    using System.Windows.Forms;
    using Sage.Diagnostics;
    using Sage.Messaging;
    using Syncfusion.Windows.Forms;
    using Syncfusion.Windows.Forms.Grid;
    using Syncfusion.Windows.Forms.Tools;

    /// <summary>
    /// Syncfusion cell renderer to display dropdown list
    /// </summary>
	public class ComboBoxExt1GridCellRenderer : GridStaticCellRenderer, IMessageFilter
	{
        #region Private variables, constructor, destructor
        /// <summary>
        /// Win32 window message identifiers tested in PreFilterMessage. Every one is a mouse press,
        /// wheel or mouse-activation message, so seeing one aimed at another window means the user
        /// clicked or scrolled away from the editing combo.
        /// </summary>
        private const int WM_MOUSEACTIVATE = 0x21;
        private const int WM_NCLBUTTONDOWN = 0xA1;
        private const int WM_NCRBUTTONDOWN = 0xA4;
        private const int WM_NCMBUTTONDOWN = 0xA7;
        private const int WM_LBUTTONDOWN = 0x201;
        private const int WM_RBUTTONDOWN = 0x204;
        private const int WM_MBUTTONDOWN = 0x207;
        private const int WM_MOUSEWHEEL = 0x20A;

        /// <summary>
        /// Passed to the agent's Activate and used to reach the message board for the initialize
        /// message sent at the end of the constructor.
        /// </summary>
        private Sage.AOF.WorkingSet _workingSet;
        /// <summary>
        /// One combo is reused for every cell this renderer edits; InitializeCombo moves and
        /// resizes it for each cell.
        /// </summary>
        private ComboBoxExt1 _combo;
        /// <summary>
        /// The stored delegates double as subscription flags: non-null means the handler is
        /// attached. This lets ConnectControlEvents and DisconnectControlEvents run repeatedly
        /// without subscribing twice or removing a handler that was never added.
        /// </summary>
        private EventHandler _comboSelectionChangeCommitted;
        private EventHandler _comboTextChanged;
        private PopupClosedEventHandler _popupContainerCloseUp;
        private ComboDropGridAgent _comboAgent = new ComboDropGridAgent();
        /// <summary>
        /// True only while OnDraw is laying out the combo. The SelectionChangeCommitted and
        /// TextChanged handlers check it, so property changes made during layout are not taken as
        /// user edits.
        /// </summary>
        private bool _bDrawing = false;
        /// <summary>
        /// The row and column last loaded into the combo, with -1 meaning none, so the next
        /// InitializeControl reloads. Binder_EditModeChanged resets both to -1.
        /// </summary>
        private int _lastActiveRow = -1;
        private int _lastActiveCol = -1;

		/// <summary>
        /// Initialize combobox grid cell renderer
		/// </summary>
        /// <param name="grid"></param>
        /// <param name="cellModel"></param>
        public ComboBoxExt1GridCellRenderer(Syncfusion.Windows.Forms.Grid.GridControlBase grid, ComboBoxExt1GridCellModel cellModel,
            Sage.AOF.WorkingSet ws)
            : base(grid, cellModel)
        {
            // Stored before Activate, which needs the working set.
            _workingSet = ws;
            // ComboBoxを生成
            _combo = new ComboBoxExt1();
            _combo.UseColors = false;

            // A new GUID gives each renderer's agent its own instance name.
            _comboAgent.InstanceName = System.Guid.NewGuid().ToString();
            // The provider may be null. In that case no data source is attached here, and the
            // initialize message at the end of the constructor is skipped as well.
            IComboDropGridDataProvider dataProvider = cellModel.GetProvider();
            if (dataProvider != null)
            {
                _comboAgent.SetDataProvider(_combo, dataProvider);
            }
            // An activation failure is logged and swallowed, so the constructor still completes
            // and the renderer is usable even though the agent is not activated.
            try
            {
                _comboAgent.Activate(_workingSet);
            }
            catch (Exception ex)
            {
                // fail.
                EventLogger.LogException(ex);
            }
            // The combo becomes a child of the grid, so the Location set from a cell rectangle in
            // InitializeCombo is measured in the grid's client coordinates.
            grid.Controls.Add(_combo);

            // Only a data-bound grid has a Binder to listen to. For other grids the row/column
            // cache is cleared only by a forced initialize.
            if (grid is Syncfusion.Windows.Forms.Grid.GridDataBoundGrid)
            {
                GridDataBoundGrid gridDataBoundGrid = grid as GridDataBoundGrid;
                gridDataBoundGrid.Binder.EditModeChanged += new EventHandler(Binder_EditModeChanged);
            }
            // 基底クラスにコンボボックスを通知
            this.SetControl(_combo);
            // コンボボックスへのフォーカスサポートを有効にする
            this.SupportsFocusControl = true;

            // The combo ends up hidden. It is shown again only by InitializeCombo, when a cell is
            // edited.
            _combo.Show();
            _combo.Hide();

            // メタデータベースの初期化メッセージを投げる
            if (dataProvider != null && dataProvider.MetaDataTableName != null && dataProvider.MetaDataTableName.Length > 0
                && dataProvider.DefaultValueMember != null && dataProvider.DefaultValueMember.Length > 0)
            {
                // The InitializeParameters properties.
                MessageTypeDescriptor message = new MessageTypeDescriptor("ControlInitialize");
                // The message is built only when both the table name and the default value member
                // are non-empty. Example: initializer name Item, table Items and member Code give
                // <InitializeParameters InstanceName='Item' SourceTableName='Items'
                // MappingName='Code' />. InstanceName here comes from the cell model, not from the
                // agent's GUID.
                message.ExtendedXml = string.Format("<InitializeParameters InstanceName='{0}' SourceTableName='{1}' MappingName='{2}' />"
                                                    , cellModel.ControlInitializerName
                                                    , dataProvider.MetaDataTableName
                                                    , dataProvider.DefaultValueMember);

                // Sends initialize parameter to control
                ws.MessageBoard(Sage.AOF.WorkingSetScope.WorkingSet).SendMessage(message.Xml, this._combo);
            }
        }
        /// <summary>
        /// Release unmanaged resources.
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose(bool disposing)
        {
            // The finally block makes sure base.Dispose runs even if disposing the combo or the
            // agent throws.
            try
            {
                if (disposing)
                {
                    // Dispose combo box.
                    if (this._combo != null) this._combo.Dispose();

                    if (_comboAgent != null) _comboAgent.Dispose();

                    // Pairs with the AddMessageFilter calls in OnActivated and OnBeginEdit.
                    MessageFilterEntryHelper.RemoveMessageFilter(this);
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }
        #endregion

        #region OnDraw,OnInitialize,OnDeactivated,OnActivated,InitializeControl
        /// <summary>
        /// Actually draw the dropdown.
        /// </summary>
        /// <param name="g"></param>
        /// <param name="clientRectangle"></param>
        /// <param name="rowIndex"></param>
        /// <param name="colIndex"></param>
        /// <param name="style"></param>
        protected override void OnDraw(Graphics g, System.Drawing.Rectangle clientRectangle, int rowIndex, int colIndex, Syncfusion.Windows.Forms.Grid.GridStyleInfo style)
        {

            // Only the current cell, while it is editing and not in the middle of deactivation,
            // gets the live combo. This branch paints nothing itself: it places the real combo
            // over the cell, and the combo paints itself. Every other case, including the current
            // cell when not editing, is drawn statically in the else branch.
            if (this.Grid.CurrentCell.HasCurrentCellAt(rowIndex, colIndex) && this.CurrentCell.IsEditing && !this.CurrentCell.IsInDeactivate)
            {
                try
                {
                    // A flag to prevent the controls events firing off during
                    // the initialization phase.
                    _bDrawing = true;

                    // Initialize the combo's properties
                    InitializeCombo(style, clientRectangle, rowIndex, colIndex);

                    // Focus the combo
                    if (!_combo.ContainsFocus)
                    {
                        // Focus is requested only when neither the combo nor any of its children
                        // holds it, so a repaint does not pull focus out of the combo's own text
                        // box.
                        _combo.Focus();
                    }
                }
                finally
                {
                    // Reset in finally so that an exception in InitializeCombo cannot leave the
                    // combo handlers muted for good.
                    _bDrawing = false;
                }
            }
            else
            {
                // maintain margins
                Rectangle textRectangle = new Rectangle(clientRectangle.Location, clientRectangle.Size);
                // The text is narrowed by the button bar width so it does not run under the button
                // drawn next. For example, a 100-pixel cell with an 18-pixel bar leaves 82 pixels
                // for text.
                textRectangle.Width = textRectangle.Width - this.Model.ButtonBarSize.Width;

                style.TextMargins.Left = 3;

                base.OnDraw(g, textRectangle, rowIndex, colIndex, style);

                // draw a flat combo button
                ControlPaint.DrawComboButton(g, this.GetButtonRectangle(rowIndex, colIndex), ButtonState.Flat);
            }
        }

        /// <summary>
        /// Lays the combo exactly over the cell's client rectangle and brings it in front of the
        /// grid. It runs on every paint of the editing cell and from OnClick just before the list
        /// is opened. ExclusiveChoiceList selects DropDownList, which restricts entry to list
        /// items; ValidateString relies on that style.
        /// </summary>
        private void InitializeCombo(Syncfusion.Windows.Forms.Grid.GridStyleInfo style, System.Drawing.Rectangle clientRectangle, int rowIndex, int colIndex)
        {
            _combo.Size = clientRectangle.Size;
            _combo.Font = style.GdipFont;
            _combo.Location = clientRectangle.Location;
            _combo.Show();
            _combo.BringToFront();
            _combo.DropDownStyle = (style.ExclusiveChoiceList)
                ? ComboBoxStyle.DropDownList
                : ComboBoxStyle.DropDown;

            // AllowNull is reset to false for each cell and is turned on only from a data-bound
            // column whose Tag is ComboBoxExt1CustomProperties. OnKeyDown checks it before
            // clearing the text.
            _combo.AllowNull = false;
            if (this.Grid is GridDataBoundGrid)
            {
                GridDataBoundGrid gridDataBoundGrid = (GridDataBoundGrid)this.Grid;
                if (gridDataBoundGrid.GridBoundColumns.Count >= colIndex)
                {
                    // The bound-column list is indexed one lower than the grid column, so grid
                    // column 3 reads GridBoundColumns[2]. The Count >= colIndex test above keeps
                    // that index below Count.
                    GridBoundColumn curColumn = gridDataBoundGrid.GridBoundColumns[colIndex - 1];
                    if (curColumn.Tag is ComboBoxExt1CustomProperties)
                    {
                        _combo.AllowNull = ((ComboBoxExt1CustomProperties)curColumn.Tag).AllowNull;
                    }
                }
            }
        }
        /// <summary>
        /// Places the button at the right edge of the cell's client rectangle. It is one pixel
        /// narrower than the bar, and one pixel shorter than the height inside the border margins.
        /// Example: right edge 200, bar width 18, inner top 10 and height 20 give x 182, y 11,
        /// width 17, height 19. The same rectangle is used to paint the button and, in OnClick, to
        /// test whether a click should open the list.
        /// </summary>
        private System.Drawing.Rectangle GetButtonRectangle(int rowIndex, int colIndex)
        {
            GridStyleInfo style = this.Grid.Model[rowIndex, colIndex];
            GridCellLayout info = this.GetCellLayout(rowIndex, colIndex, style);
            Rectangle rect = GridMargins.RemoveMargins(info.ClientRectangle,
                                                       this.Grid.Model.StyleInfoBordersToMargins(style));
            return new Rectangle(info.ClientRectangle.Right - this.Model.ButtonBarSize.Width,
                                 rect.Top + 1,
                                 this.Model.ButtonBarSize.Width - 1,
                                 rect.Height - 1);
        }

        /// <summary>
        /// Performs initilization for renderers.
        /// </summary>
        /// <param name="rowIndex"></param>
        /// <param name="colIndex"></param>
        protected override void OnInitialize(int rowIndex, int colIndex)
        {
            // Forces a reload even when the row and column match the cache, since the renderer is
            // being bound to a cell afresh. base.OnInitialize runs in finally, so the grid's own
            // initialization still happens if loading the value throws.
            try
            {
                InitializeControl(rowIndex, colIndex, true);
                ConnectControlEvents();
            }
            finally
            {
                base.OnInitialize(rowIndex, colIndex);
            }

        }

		/// <summary>
		/// Initialize control value with new cell details
		/// </summary>
        /// <param name="rowIndex"></param>
        /// <param name="colIndex"></param>
        private void InitializeControl(int rowIndex, int colIndex)
        {
            // The non-forced form, used by OnActivated and OnBeginEdit, skips the reload when the
            // cell is the one last loaded.
            InitializeControl(rowIndex, colIndex, false);
        }

        /// <summary>
        /// Initialize the control.
        /// </summary>
        /// <param name="rowIndex"></param>
        /// <param name="colIndex"></param>
        /// <param name="bForceInitialize"></param>
        private void InitializeControl(int rowIndex, int colIndex, bool bForceInitialize)
        {
            // Reloads only for a new cell or when forced. Re-entering edit on the same cell
            // therefore keeps whatever the combo currently holds.
            if (rowIndex != _lastActiveRow || colIndex != _lastActiveCol || bForceInitialize)
            {

                GridStyleInfo style = this.Grid.Model[rowIndex, colIndex];
                // SelectedValue takes the raw cell value, while SavedValue and ControlValue get
                // its string form. Convert.ToString turns a null cell value into an empty string.
                _combo.SelectedValue = style.CellValue;

                // Save text
                _combo.SavedValue = Convert.ToString(style.CellValue);

                // set text box
                this.ControlValue = _combo.SavedValue;

                // Read-only follows the cell style on each reload. This also undoes the read-only
                // lock that Combo_TextChanged applies when a change is vetoed.
                _combo.ReadOnly = style.ReadOnly;

                _lastActiveRow = rowIndex;
                _lastActiveCol = colIndex;
            }
        }

        /// <summary>
        /// Clear values when exiting edit mode
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Binder_EditModeChanged(object sender, EventArgs e)
        {
            // Clearing the cache makes the next InitializeControl reload from the cell. A value
            // changed through the binder is then picked up even when the same cell is edited
            // again.
            _lastActiveRow = -1;
            _lastActiveCol = -1;
        }

        /// <summary>
        /// Used to attach to events
        /// </summary>
        private void ConnectControlEvents()
        {
            // Called from OnInitialize, OnActivated and OnBeginEdit, which can all run for one
            // edit. Each subscription is therefore guarded by its delegate field.
            if (_comboSelectionChangeCommitted == null)
            {
                _comboSelectionChangeCommitted = new EventHandler(Combo_SelectionChangeCommitted);
                _combo.SelectionChangeCommitted += _comboSelectionChangeCommitted;
            }

            if (_comboTextChanged == null)
            {
                _comboTextChanged = new EventHandler(Combo_TextChanged);
                _combo.TextChanged += _comboTextChanged;
            }

            if (_popupContainerCloseUp == null)
            {
                _popupContainerCloseUp = new PopupClosedEventHandler(PopupContainer_CloseUp);
                _combo.PopupContainer.CloseUp += _popupContainerCloseUp;
            }
        }

        /// <summary>
        /// Used to detach from events
        /// </summary>
        private void DisconnectControlEvents()
        {
            // Called from OnDeactived. Nulling each field lets the next ConnectControlEvents
            // subscribe again.
            if (_comboSelectionChangeCommitted != null)
            {
                _combo.SelectionChangeCommitted -= _comboSelectionChangeCommitted;
                _comboSelectionChangeCommitted = null;
            }

            if (_comboTextChanged != null)
            {
                _combo.TextChanged -= _comboTextChanged;
                _comboTextChanged = null;
            }

            if (_popupContainerCloseUp != null)
            {
                _combo.PopupContainer.CloseUp -= _popupContainerCloseUp;
                _popupContainerCloseUp = null;
            }
        }

        /// <summary>
        /// Overridden to handle the saving of changes.
        /// </summary>
        /// <returns></returns>
        protected override bool OnSaveChanges()
        {
            // Only a modified cell is written back, and the value written is the combo's
            // SelectedValue, not its text. Returning false tells the grid that nothing was saved.
            if (this.CurrentCell.IsModified)
            {
                this.Grid.Focus();

                GridStyleInfo style = this.Grid.Model[RowIndex, ColIndex];
                style.CellValue = _combo.SelectedValue;
                return true;
            }

            return false;
        }

        /// <summary>
        /// The grid takes focus back only if the combo was showing. Handlers and the message filter
        /// are detached every time, so no combo event or mouse message reaches this renderer while
        /// no cell is active.
        /// </summary>
        protected override void OnDeactived(int rowIndex, int colIndex)
        {
            // Hide and release the controls
            if (_combo.Visible)
            {
                _combo.Hide();
                this.Grid.Focus();
            }

            DisconnectControlEvents();
            MessageFilterEntryHelper.RemoveMessageFilter(this);
        }

        /// <summary>
        /// Loads the cell through the cache-aware overload, then attaches the handlers and the
        /// message filter. OnDeactived undoes all three.
        /// </summary>
        protected override void OnActivated()
        {
            base.OnActivated();
            InitializeControl(this.CurrentCell.RowIndex, this.CurrentCell.ColIndex);
            ConnectControlEvents();
            MessageFilterEntryHelper.AddMessageFilter(this, false);
        }

        /// <summary>
        /// On the first edit, Initialized is false, so the full base Initialize runs. Later edits
        /// reload only if the cell changed. The message filter is registered in either case before
        /// base.OnBeginEdit runs.
        /// </summary>
        protected override void OnBeginEdit()
        {
            if (!this.Initalized)
            {
                this.Initialize(this.CurrentCell.RowIndex, this.CurrentCell.ColIndex);
            }
            else // update
            {
                this.InitializeControl(this.CurrentCell.RowIndex, this.CurrentCell.ColIndex);
                ConnectControlEvents();
            }

            MessageFilterEntryHelper.AddMessageFilter(this, false);

            base.OnBeginEdit();
        }
        #endregion

        #region IsDroppedDown,NotifyCurrentCellChanged,OnValidate,ValidateString,OnCloseDropDown
        /// <summary>
        /// Reports the combo's own list state. OnKeyDown uses it to ignore clearing while the list
        /// is open.
        /// </summary>
        protected override bool IsDroppedDown
        {
            get
            {
                return _combo.DroppedDown;
            }
        }

        protected override void NotifyCurrentCellChanged()
        {
            base.NotifyCurrentCellChanged();
        }

        /// <summary>
        /// An unmodified cell passes without its text being checked.
        /// </summary>
        protected override bool OnValidate()
        {
            if (this.CurrentCell.IsModified)
            {
                if (!ValidateString(ControlText))
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Empty or null text always passes here. Text that matches no item fails only in
        /// DropDownList style; in DropDown style free text goes on to the base check. Example: with
        /// items A and B, text C fails when ExclusiveChoiceList is set and is passed to
        /// base.ValidateString otherwise.
        /// </summary>
        public override bool ValidateString(string text)
        {
            if (text == null || text.Length == 0)
                return true;

            int itemIndex = _combo.FindItem(text);
            if (itemIndex == -1 && _combo.DropDownStyle == ComboBoxStyle.DropDownList)
            {
                return false;
            }

            return base.ValidateString(text);
        }

        /// <summary>
        /// Overridden without calling base, so the base renderer's close handling is skipped. A
        /// committed choice is picked up in PopupContainer_CloseUp instead.
        /// </summary>
        protected override void OnCloseDropDown(PopupCloseType reason)
        {
        }
        #endregion

        #region Combo_SelectionChangeCommitted,PopupContainer_CloseUp,Combo_TextChanged
        /// <summary>
        /// Items dropdown event, do we update the cells value? 
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Combo_SelectionChangeCommitted(object sender, EventArgs e)
        {
            // Ignored while OnDraw lays out the combo and while the agent requeries its data
            // source, since both change the selection without the user. A real pick starts editing
            // if needed, marks the cell modified and copies SelectedValue into ControlValue.
            if (!_bDrawing && !_comboAgent.IsRequeryingDataSource)
            {
                if (!this.CurrentCell.IsEditing)
                {
                    this.CurrentCell.BeginEdit();
                }
                this.CurrentCell.IsModified = true;
                NotifyCurrentCellChanged();
                this.ControlValue = _combo.SelectedValue;
            }

        }

        /// <summary>
        /// Handles the close up event
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void PopupContainer_CloseUp(object sender, PopupClosedEventArgs e)
        {
            // Only a close of type Done counts as a choice; other close types leave the modified
            // flag unchanged. Unlike the other two handlers, this one has no _bDrawing or requery
            // guard.
            if (e.PopupCloseType == PopupCloseType.Done)
            {
                this.CurrentCell.IsModified = true;
                NotifyCurrentCellChanged();
                this.ControlValue = _combo.SelectedValue;
            }
        }

        /// <summary>
        /// Text field event, do we update the cells value?
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Combo_TextChanged(object sender, EventArgs e)
        {
            // Guarded like Combo_SelectionChangeCommitted, so text set during layout or by a data
            // requery is not taken as typing.
            if (!_bDrawing && !_comboAgent.IsRequeryingDataSource)
            {
                if (!this.CurrentCell.IsEditing)
                {
                    this.CurrentCell.BeginEdit();
                }

                // When the grid vetoes the change, the cell's stored value is written back into
                // the combo with the current cell's events suspended. The cell is marked
                // unmodified, and the combo is locked read-only until InitializeControl next
                // reloads ReadOnly from the style.
                if (!NotifyCurrentCellChanging())
                {
                    this.CurrentCell.SuspendEvents();

                    this.InitializeControlText(this.StyleInfo.CellValue);

                    this.CurrentCell.IsModified = false;
                    _combo.ReadOnly = true;
                    this.CurrentCell.ResumeEvents();
                    return;
                }

                NotifyCurrentCellChanged();
                this.ControlValue = _combo.SelectedValue;

                // Keeps the grid's active text in step with what was typed. The modified flag is
                // set last, after the change notifications.
                this.Model.SetActiveText(this.RowIndex, this.ColIndex, _combo.Text);
                this.CurrentCell.IsModified = true;
            }
        }
        #endregion


        #region OnClick,OnDoubleClick,OnKeyPress,OnKeyDown
        /// <summary>
        /// A left click on the current cell starts editing in two cases: when the grid activates on
        /// click and the point is inside the cell, or when FocusCellOnTabIn is set, wherever the
        /// point is. A click inside the button rectangle also lays out the combo at once and opens
        /// its list, without waiting for the next paint. Example: with a button spanning x 182 to
        /// 198, a click at x 190 opens the list, while x 50 only begins editing.
        /// </summary>
        protected override void OnClick(int rowIndex, int colIndex, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Left && this.Grid.CurrentCell.HasCurrentCellAt(rowIndex, colIndex))
            {
                GridCellLayout layout = this.GetCellLayout(rowIndex, colIndex, this.Grid.Model[rowIndex, colIndex]);

                Point pt = new Point(e.X, e.Y);
                bool bContains = layout.ClientRectangle.Contains(pt);

                bool bActivate = false;
                if (bContains && (this.Grid.Model.Options.ActivateCurrentCellBehavior & GridActivateCurrentCellBehaviorFlags.Click) !=
                       GridActivateCurrentCellBehaviorFlags.None)
                {
                    bActivate = true;
                }
                else if ((this.Grid.Model.Options.ActivateCurrentCellBehavior &
                       GridActivateCurrentCellBehaviorFlags.FocusCellOnTabIn) !=
                       GridActivateCurrentCellBehaviorFlags.None)
                {
                    bActivate = true;
                }

                if (bActivate)
                {
                    bool bDropDown = false;

                    if (GetButtonRectangle(rowIndex, colIndex).Contains(pt))
                    {
                        bDropDown = true;
                    }

                    this.CurrentCell.BeginEdit();

                    if (bDropDown)
                    {
                        InitializeCombo(this.Grid.Model[rowIndex, colIndex], layout.ClientRectangle,
                                        rowIndex, colIndex);
                        _combo.DroppedDown = true;
                    }
                }
            }

            base.OnClick(rowIndex, colIndex, e);
        }

        /// <summary>
        /// Uses the same rule as OnClick but with the DoubleClick flag. It does not check that the
        /// cell is current and never opens the list.
        /// </summary>
        protected override void OnDoubleClick(int rowIndex, int colIndex, MouseEventArgs e)
        {
            GridCellLayout layout = this.GetCellLayout(rowIndex, colIndex, this.Grid.Model[rowIndex, colIndex]);


            bool bContains = layout.ClientRectangle.Contains(new Point(e.X, e.Y));

            bool bActivate = false;
            if (bContains && (this.Grid.Model.Options.ActivateCurrentCellBehavior & GridActivateCurrentCellBehaviorFlags.DoubleClick) !=
                   GridActivateCurrentCellBehaviorFlags.None)
            {
                bActivate = true;
            }
            else if ((this.Grid.Model.Options.ActivateCurrentCellBehavior &
                   GridActivateCurrentCellBehaviorFlags.FocusCellOnTabIn) !=
                   GridActivateCurrentCellBehaviorFlags.None)
            {
                bActivate = true;
            }

            if (bActivate)
            {
                this.CurrentCell.BeginEdit();
            }

            base.OnDoubleClick(rowIndex, colIndex, e);
        }

        /// <summary>
        /// Handles printable keys that arrive while the grid, not the combo, has focus. The combo
        /// is focused and the key is replayed to it through PressKey, because the original
        /// keystroke went to the grid. Ctrl and Alt combinations are left alone.
        /// </summary>
        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            bool bControlDown = (Control.ModifierKeys & Keys.Control) != Keys.None;
            bool bAltDown = (Control.ModifierKeys & Keys.Alt) != Keys.None;

            if (!e.Handled && !bControlDown && !bAltDown)
            {
                if (!char.IsControl(e.KeyChar) && !IsReadOnly() && this.SupportsFocusControl)
                {
                    if (!this.CurrentCell.HasControlFocus)
                    {
                        // If editing is already under way, only focus is moved. Otherwise editing
                        // starts first, and in DropDown style the whole text is selected so the
                        // replayed key replaces it.
                        if (this.CurrentCell.IsEditing)
                        {
                            // Re-press key when focused
                            Form form = _combo.FindForm();
                            if (form != null)
                                form.Focus();

                            this.Grid.BringToFront();
                            _combo.BringToFront();
                            _combo.Focus();
                            Trace.WriteLine("Re-pressing key");
                            PressKey(e.KeyChar, false);
                        }
                        else if (this.CurrentCell.BeginEdit())
                        {
                            _combo.Focus();
                            if (_combo.DropDownStyle == ComboBoxStyle.DropDown)
                            { //  Select All
                                _combo.TextBox.SelectionStart = 0;
                                _combo.TextBox.SelectionLength = _combo.TextBox.Text.Length;
                            }
                            PressKey(e.KeyChar, false);
                        }
                        e.Handled = true;
                    }
                }
                else if (e.KeyChar == Convert.ToChar(Keys.Escape))
                {
                    if (this.CurrentCell.IsModified)
                    {
                        _combo.SelectedValue = this.Grid.Model[this.CurrentCell.RowIndex, this.CurrentCell.ColIndex].CellValue;
                        _combo.Text = Convert.ToString(this.Grid.Model[this.CurrentCell.RowIndex, this.CurrentCell.ColIndex].CellValue);
                        this.CurrentCell.RejectChanges();
                        this.CurrentCell.CancelEdit();
                        this.CurrentCell.Refresh();
                        this.CurrentCell.ScrollInView();
                        e.Handled = true;
                    }
                    else
                    {
                        this.CurrentCell.CancelEdit();
                    }

                    // With FocusCellOnTabIn set, editing restarts at once, so the cell stays in
                    // edit mode showing the restored value.
                    if ((this.Grid.Model.Options.ActivateCurrentCellBehavior &
                        GridActivateCurrentCellBehaviorFlags.FocusCellOnTabIn) !=
                        GridActivateCurrentCellBehaviorFlags.None)
                    {
                        this.CurrentCell.BeginEdit();
                    }
                }
            }
            base.OnKeyPress(e);
        }
        /// <summary>
        /// Handles the keydown events. This routine will send a raw keyboard event with the key
        ///  pressed that will be intercepted by the combo box.
        /// </summary>
        /// <param name="e"></param>
        protected override void OnKeyDown(KeyEventArgs e)
        {
            // The base handler runs first, and its Handled flag decides whether anything below
            // applies. The key code is treated as a character. F1, for example, is 112, which is
            // not a control character, so it passes the outer test.
            base.OnKeyDown(e);

            if (!e.Handled && (Control.ModifierKeys == Keys.None) && !Char.IsControl(Convert.ToChar(e.KeyValue)))
            {
                // characters reg keys for the text box to flush/get key downs and
                // expose the dd list
                if (e.KeyCode >= Keys.F1 && e.KeyCode <= Keys.F9 && (e.KeyCode != Keys.F2))
                {
                    if (this.CurrentCell.BeginEdit())
                    {
                        _combo.Focus();
                        PressKey(Convert.ToChar(e.KeyValue), true);
                    }
                }
                else if (e.KeyCode == Keys.F2)
                {//Toggle editing
                    e.Handled = true;
                    if (this.CurrentCell.IsEditing)
                    {
                        this.CurrentCell.EndEdit();
                    }
                    else if (this.CurrentCell.BeginEdit())
                    {
                        _combo.Focus();
                    }
                }
                else if (e.KeyCode == Keys.Back || e.KeyCode == Keys.Delete)
                {
                    // The selection must be empty or exactly the current cell, so multi-cell
                    // selections are left alone. In that case the key is marked handled even when
                    // clearing is refused, so AllowNull false blocks clearing completely.
                    if (Control.ModifierKeys == Keys.Alt)
                        return;

                    GridRangeInfoList ranges = this.Grid.Model.Selections.Ranges;
                    if (Control.ModifierKeys == Keys.None && (ranges.Count == 0 || (ranges.Count == 1 && ranges[0] == GridRangeInfo.Cell(this.RowIndex, this.ColIndex))))
                    {
                        // Disallow null value if the value of AllowNull is false
                        if (!IsReadOnly() && _combo.AllowNull && !IsDroppedDown && OnDeleting() && this.Grid.RaiseCurrentCellDeleting())
                        {
                            if (!this.CurrentCell.IsEditing)
                                this.CurrentCell.BeginEdit();
                            // Emptying the text raises Combo_TextChanged, which records the change
                            // as a modification.
                            _combo.Text = "";
                            this.CurrentCell.ScrollInView();
                        }

                        e.Handled = true;
                    }
                }
                else if (e.KeyCode == Keys.End)
                {
                    // End starts editing and puts the caret after the last character. Caret
                    // placement happens only in DropDown style, where the text box is editable.
                    if (Control.ModifierKeys == Keys.None && !this.CurrentCell.HasControlFocus && _combo.Enabled) // text box is visible...
                    {
                        if (this.CurrentCell.BeginEdit())
                        {
                            if (_combo.DropDownStyle == ComboBoxStyle.DropDown)
                            {
                                this.CurrentCell.HasControlFocus = true;
                                _combo.TextBox.SelectionStart = _combo.TextBox.Text.Length;
                                _combo.TextBox.SelectionLength = 0;
                                this.CurrentCell.ScrollInView();
                                e.Handled = true;
                            }
                        }
                    }
                }
                else if (e.KeyCode == Keys.Home)
                {
                    // Home works like End but puts the caret before the first character.
                    if (Control.ModifierKeys == Keys.None && !this.CurrentCell.HasControlFocus && _combo.Enabled) // text box is visible...
                    {
                        if (this.CurrentCell.BeginEdit())
                        {
                            if (_combo.DropDownStyle == ComboBoxStyle.DropDown)
                            {
                                this.CurrentCell.HasControlFocus = true;
                                _combo.TextBox.SelectionStart = 0;
                                _combo.TextBox.SelectionLength = 0;
                                this.CurrentCell.ScrollInView();
                                e.Handled = true;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Sends a keyboard event to the combo box.
        /// </summary>
        /// <param name="keyCode">The character to send into the combo.</param>
        /// <param name="bIsRawKeyboardKey">Flag to determine if the key is an F? key.</param>
        private static void PressKey(char keyCode, bool bIsRawKeyboardKey)
        {
            // A character is sent as the virtual-key code of the key that types it on the
            // keyboard layout (the low byte of VkKeyScan), with the shift state as it is held. A
            // character that no key types gives 255, which is no key.
            if (!bIsRawKeyboardKey)
            {
                // Convert.ToByte below throws for a value over 255. The mask keeps mapped
                // characters within 0 to 255, and raw keys come from KeyValue for F1 to F9, which
                // is 112 to 120.
                keyCode = (char)(VkKeyScan(keyCode) & 0xFF);
            }

            // The first call presses the key with the extended-key flag (1). The second sends
            // flags 3, which adds the key-up flag (2), releasing it. The pair yields one keystroke
            // that goes to whichever window has focus, which is why callers focus the combo first.
            keybd_event(Convert.ToByte(keyCode), 69, 1, new UIntPtr(0));
            keybd_event(Convert.ToByte(keyCode), 69, 3, new UIntPtr(0));
        }

        [DllImport("user32.dll")]
        static extern void keybd_event(byte bVk, byte bScan, uint dwFlags, UIntPtr dwExtraInfo);

        [DllImport("user32.dll", CharSet = CharSet.Unicode)]
        static extern short VkKeyScan(char ch);
        #endregion


        #region CanCopy,CanCut,Cut,CanPaste,Paste
        /// <summary>
        /// Copy is always offered. Cut and Paste defer to the combo's own enabled state and report
        /// whether they acted.
        /// </summary>
        public override bool CanCopy()
        {
            return true;
        }
        public override bool CanCut()
        {
            return _combo.IsCutEnabled();
        }
        public override bool Cut()
        {
            if (this.CanCut())
            {
                _combo.Cut();
                return true;
            }
            return false;
        }
        public override bool CanPaste()
        {
            return _combo.IsPasteEnabled();
        }
        public override bool Paste()
        {
            if (this.CanPaste())
            {
                _combo.Paste();
                return true;
            }
            return false;
        }
        #endregion

        #region PreFilterMessage,IsRelatedControl
        #region IMessageFilter Members
        /// <summary>
        /// While registered, it sees every message on the application's thread. It acts only when
        /// the combo is showing for an active edit that is not being deactivated.
        /// </summary>
        public bool PreFilterMessage(ref Message m)
        {
            if (!_combo.Visible || !this.CurrentCell.IsEditing || this.CurrentCell.IsInDeactivate)
                return false;

            if (m.Msg == WM_MOUSEACTIVATE || m.Msg == WM_LBUTTONDOWN || m.Msg == WM_RBUTTONDOWN || m.Msg == WM_MBUTTONDOWN ||
                    m.Msg == WM_MOUSEWHEEL || m.Msg == WM_NCLBUTTONDOWN || m.Msg == WM_NCRBUTTONDOWN || m.Msg == WM_NCMBUTTONDOWN)
            {
                // A window that is not a WinForms control gives null here. Null is never related,
                // so a click on such a window ends the edit too.
                Control c = Control.FromHandle(m.HWnd);

                if (ReferenceEquals(_combo, c))
                {
                    return false;
                }

                if (IsRelatedControl(c, true))
                {
                    return false;
                }

                // A mouse press or wheel anywhere outside the combo and its related controls ends
                // the edit. An exception from EndEdit goes to the application's thread-exception
                // handler instead of escaping the message loop.
                try
                {
                    this.CurrentCell.EndEdit();
                }
                catch (Exception ex)
                {
                    Application.OnThreadException(ex);
                }
            }

            // Always false, so no message is swallowed and the click still reaches its target
            // after the edit ends.
            return false;
        }
        #endregion
        /// <summary>
        /// Counts as related: the combo, its children, its parent (the grid, per the constructor),
        /// the popup control and its children. With askPopupParent, any control inside the combo's
        /// parent also counts, so clicks within the grid do not end editing through the filter.
        /// Everything is unrelated while the combo is hidden or not editing.
        /// </summary>
        public override bool IsRelatedControl(Control control, bool askPopupParent)
        {
            if (!_combo.Visible || !this.CurrentCell.IsEditing)
                return false;

            if (ReferenceEquals(_combo, control) || _combo.Contains(control) ||
                 ReferenceEquals(control, _combo.Parent) ||
                 ReferenceEquals(control, _combo.PopupControl) || _combo.PopupControl.Contains(control))
            {
                return true;
            }

            if (askPopupParent)
            {
                if (control != null && _combo.Parent != null)
                {
                    if (ReferenceEquals(control, _combo.Parent) || _combo.Parent.Contains(control))
                    {
                        return true;
                    }
                }
            }

            return false;
        }
        #endregion
    }
}
