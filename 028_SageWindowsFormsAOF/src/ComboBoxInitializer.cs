/*
 * Sets up a Syncfusion combo box from a field's metadata: its max length, its text alignment, and
 * a list taken from the field's own list data or from a custom list looked up by correspondence
 * code. When the drop-down is a GridListControl, it loads metadata under the grid's name and
 * stores, per grid, a table of column index to field built from the header texts. It also
 * subscribes a PrepareViewStyleInfo handler. As cells are drawn, that handler rewrites header text
 * to field descriptions and uses the stored fields to align cells and show list-backed columns as
 * read-only combo cells.
 */
using System;
using System.Collections;
using System.Data;
using System.Windows.Forms;

using Sage.Data.CRE;
using Sage.Business.CRE;

using Syncfusion.Windows.Forms.Grid;
using Syncfusion.Windows.Forms.Tools;

namespace Sage.Windows.Forms.AOF
{
	/// <summary>
	/// For comboboxes it does a standard initialization and then
	/// since the dropdown portion of the combobox is shown in its
	/// own window that uses a grid, it initializes that grid by
	/// asking for metadata for each column.  When the window is
	/// finally created it "hooks" the PreparedViewStyleInfo so 
	/// that it can refer back to metadata when the window is created.
	/// </summary>
	internal class ComboBoxInitializer : IControlInitializer
	{
		/// <summary>
		/// Nothing in this class reassigns _connectionType, so drop-down metadata always comes from
		/// the Accounting source.
		/// </summary>
		MetaDataLoader _metaDataLoader = new MetaDataLoader();
		MetaDataLoader.ConnectionType _connectionType = MetaDataLoader.ConnectionType.Accounting;

		/// <summary>
		/// Keys are GridListControl instances and values are Hashtables of column index to
		/// IDataField; Initialize fills it and Grid_PrepareViewStyleInfo reads it.
		/// </summary>
		Hashtable _columnMetadataForGrid = new Hashtable();
		Hashtable _headerRowHeightForGrid = new Hashtable();
		FormattingService _formattingService;

		#region IControlInitializer Members
		public bool Initialize(object c, IDataField field, FormattingService services)
		{
			// Returning false lets the agent's loop try its next initializer; every ComboBoxBase
			// returns true, even with a null field.
			if (!(c is ComboBoxBase))
				return false;

			ComboBoxBase cb = (ComboBoxBase)c;

			if (field != null)
			{
				ComboDropDown cdd = (ComboDropDown)cb;
				// Only unformatted string fields use ColumnSize: such a field with ColumnSize 7
				// gets MaxLength 7, while formatted or non-string fields get DefaultWidth.
				cdd.MaxLength = field.Formatted || field.DataType != typeof (string) ? field.DefaultWidth : field.ColumnSize;
				cdd.TextAlign = field.AlphaRightJustify ? HorizontalAlignment.Right : HorizontalAlignment.Left;
				if (cb is ComboBoxBaseDataBound)
				{
					ComboBoxBaseDataBound cbO = (ComboBoxBaseDataBound)cb;
					bool dataSourceSet = false;

					// The field's own list data wins when its first table has rows; the custom
					// list is only consulted otherwise and only for a non-zero correspondence
					// code.
					if (field.ListData != null && field.ListData.Tables.Count > 0 && field.ListData.Tables[0].Rows.Count > 0)
					{
						cbO.DataSource = field.ListData.Tables[0].Copy();
						dataSourceSet = true;
					}
					else if (field.CorrespondenceCode != 0)
					{
						DataTable dt = services.GetCustomListForFieldCode(field.CorrespondenceCode);
						
						// An empty custom list leaves DataSource unchanged, so dataSourceSet stays
						// false and no members are assigned.
						if (dt != null && dt.Rows.Count > 0)
						{
							// The copy is sanitized, so removing duplicate descriptions does not
							// alter the table the service returned.
							dt = dt.Copy();
							CustomListHelper.SanitizeTable(dt);
							cbO.DataSource = dt;
							dataSourceSet = true;
						}
					}

					if (dataSourceSet)
					{
						// String-typed fields store the Description text itself as the value;
						// other types store the Id.
						cbO.ValueMember = field.DataType == typeof(string) ? Constants.DESCRIPTION : Constants.ID;
						cbO.DisplayMember = Constants.DESCRIPTION;
					}
				}
				else
				{
					// call our own initialize on this child control
					// so it gets initialized correctly as well.
					ListInitializer li = new ListInitializer();
					li.Initialize(cb.ListControl, field, services);
				}
			}

			// setup the list part here to give it the column resources
			// metadata to render its headers (and text alignment)
			if (cb.PopupControl is GridListControl)
			{
				// Any exception from the casts or the metadata lookup is swallowed; the combo
				// keeps its earlier setup and Initialize still returns true.
				try
				{
					GridListControl grid = (GridListControl)cb.PopupControl;

					// HOOK HOOK HOOK!!! For when the window is finally created
					grid.Grid.PrepareViewStyleInfo +=new GridPrepareViewStyleInfoEventHandler(Grid_PrepareViewStyleInfo);

					if (grid.Name.Length > 0)
					{
						IMetaDataTable table = _metaDataLoader.GetMetaData(grid.Name, _connectionType);

						if (table != null)
						{
                            Hashtable columns = new Hashtable();
                            // Hashtable.Add throws if this grid is already stored, and the outer
                            // catch then ends the setup for this grid.
                            _columnMetadataForGrid.Add(grid, columns);

                            // Data columns start at 1; the row-0 cell holds the mapping name used
                            // as the metadata key.
                            for (int i = 1; i <= grid.Grid.ColCount; i++)
                            {
                                // Each column has its own try so one failed lookup does not stop
                                // the rest.
                                try
                                {
                                    string mappingName = grid.Grid.Model[0, i].Text;
                                    IDataField columnField = table[mappingName];

                                    if (columnField != null)
                                    {
                                        columns.Add(i, columnField);
                                        // The column that supplies the display text also sets the
                                        // combo's edit-box alignment.
                                        if (mappingName == grid.DisplayMember)
                                        {
                                            ((ComboDropDown)cb).TextAlign = columnField.AlphaRightJustify ? HorizontalAlignment.Right : HorizontalAlignment.Left;
                                        }
                                    }
                                }
                                catch
                                {
                                }
                            }
                        }
                    }
				}
				catch 
				{
				}
			}

			return true;
		}
		#endregion

		private void Grid_PrepareViewStyleInfo(object sender, GridPrepareViewStyleInfoEventArgs e)
		{
			GridControl ctrl = (GridControl)sender;

			// The parent GridListControl is the same key stored in _columnMetadataForGrid during
			// Initialize.
			GridListControl parent = (GridListControl)ctrl.Parent;

			// Column 0 is the row header and is left as is.
			if (parent != null && e.ColIndex > 0)
			{
				if (e.RowIndex == 0)
				{
					// Raw descriptions are replaced first; the result is then tried as a field
					// name in the metadata.
					string val = Formatter.ReplaceDescriptions(e.Style.Text);

					if (parent.Name.Length > 0)
					{
						try
						{
							IMetaDataTable table = _metaDataLoader.GetMetaData(parent.Name, _connectionType);
							IDataField column = table[val];
							if (column != null)
							{
								val = column.FieldDescription;
							}
						}
						catch
						{
						}
					}

					// When no field matches or the lookup throws, the header keeps the replaced
					// text.
					e.Style.Text = val;
				}
				else if (_columnMetadataForGrid.Contains(parent))
				{
					// grab in the metadata for the column
					Hashtable cols = (Hashtable)_columnMetadataForGrid[parent];

					if (cols.Contains(e.ColIndex))
					{
						IDataField columnField = (IDataField)cols[e.ColIndex];

						if (columnField != null)
						{
							e.Style.HorizontalAlignment = columnField.AlphaRightJustify ? GridHorizontalAlignment.Right : GridHorizontalAlignment.Left;
							
							// A field with list items makes the cell a read-only combo over the
							// first ListData table, so a stored Id is drawn as its Description.
							if (columnField.NumItems > 0)
							{
								DataSet ds = columnField.ListData;

								if (ds != null)
								{
									DataTable dt = ds.Tables[0];

									if (dt != null)
									{
										e.Style.CellType = "ComboBox";
										e.Style.DataSource = dt;
										e.Style.DisplayMember = Constants.DESCRIPTION;
										e.Style.ValueMember = Constants.ID;
										e.Style.ReadOnly = true;
										e.Style.ShowButtons = GridShowButtons.Show;
									}
								}
							}
						}
					}
				}
			}
		}
		/// <summary>
		/// Created on first use and reused for every header cell.
		/// </summary>
		private FormattingService Formatter
		{
			get
			{
				if (_formattingService == null)
				{
					_formattingService = new FormattingService();
				}
				return _formattingService;
			}
		}
	}
}
