/*
 * Removes the control characters that BadChar rejects from typed text and, where needed,
 * upper-cases it, in grid cells and in single controls. BaseGuard reads and sets SelectionStart
 * and SelectionLength by reflection and keeps a list of control types left untouched.
 * GridTextGuard subscribes to grid events in its constructor. It filters the current cell's editor
 * text and pasted text, taking the upper-case rule from field metadata, and rescues unparsable
 * dates. ControlTextGuard does the same filtering for one control while that control has focus.
 */
namespace Sage.Windows.Forms.AOF 
{
	using System;
	using System.Reflection;
	using System.Collections;
	using System.Windows.Forms;
	using System.Text;
	using Syncfusion.Windows.Forms.Grid;
	using Syncfusion.Windows.Forms.Tools;
	using Sage.Data.CRE;

	internal class BaseGuard
	{
		#region Private Members

		const string SelectionStart = "SelectionStart";
		const string SelectionLength = "SelectionLength";

		private ArrayList _badControlList = new ArrayList();

		#endregion

		#region Constructors

		public BaseGuard()
		{
			_badControlList.Add(typeof(MaskedEditBox));
			_badControlList.Add(typeof(GridMaskedEditBox));
			_badControlList.Add(typeof(RichTextBox));
		}
		#endregion

		#region Protected Functions
		/// <summary>
		/// Works on any control exposing a SelectionStart property; other controls, and null, give
		/// 0. Add shifts the result by the change in text length, which is zero or negative in the
		/// callers below.
		/// </summary>
		protected static int GetCaretPosition(Control control, int Add)
		{
			if(control == null)
			{
				return 0;
			}
			if(control.GetType().GetProperty(SelectionStart) != null)
			{
				int location = (int)control.GetType().GetProperty(SelectionStart).GetValue(control,null);
				return location + Add;
			}
			else
			{
				return 0;
			}
		}

		protected static int GetSelectionLength(Control control)
		{
			if(control == null)
			{
				return 0;
			}

			int length = 0;
			if(control.GetType().GetProperty(SelectionLength) != null)
			{
				length = (int)control.GetType().GetProperty(SelectionLength).GetValue(control,null);
			}
			return length;
		}


		protected static void SetCaretPosition(Control control, int location)
		{
			if(control == null)
			{
				return;
			}

			// Negative locations are ignored. SelectionLength is cleared so that the caret shows
			// as a point rather than a selection.
			if(control.GetType().GetProperty(SelectionStart) != null && location >= 0)
			{
				control.GetType().GetProperty(SelectionStart).SetValue(control,location,null);
				if(control.GetType().GetProperty(SelectionLength) != null)
				{
					control.GetType().GetProperty(SelectionLength).SetValue(control,0,null);
				}
			}
		}

		protected bool IsBadControl(Control c)
		{
			if(c == null)
			{
				return false;
			}
			// Contains matches the exact runtime type, so subclasses of the listed types are still
			// filtered.
			return _badControlList.Contains(c.GetType());
		}
		#endregion

	}

	internal class GridTextGuard : BaseGuard
	{
		private GridDataBoundGrid _grid;
		private AgentControlExtender _agentControlExtender;
		private Sage.Data.CRE.MetaDataLoader _metaDataLoader = new MetaDataLoader();
		/// <summary>
		/// The WebServer default is replaced by the constructor's argument.
		/// </summary>
		private Sage.Data.CRE.MetaDataLoader.ConnectionType _connectionType = MetaDataLoader.ConnectionType.WebServer;
	
		/// <summary>
		/// Handlers are attached here, and this class never removes them.
		/// </summary>
		public GridTextGuard(GridDataBoundGrid grid, AgentControlExtender controlExtender, MetaDataLoader.ConnectionType type)
		{			
			_connectionType = type;
			_agentControlExtender = controlExtender;
			_grid  = grid;
			_grid.CurrentCellChanged += new EventHandler(grid_CurrentCellChanged);				
			_grid.Model.PasteCellText += new GridPasteCellTextEventHandler(Model_PasteCellText);
			_grid.Model.SaveCellFormattedText += new GridCellTextEventHandler(Model_SaveCellFormattedText);
			_grid.Model.SaveCellText +=new GridCellTextEventHandler(Model_SaveCellText);
		}

		private void grid_CurrentCellChanged(object sender,EventArgs e)
		{			
			if(_grid.CurrentCell.Renderer == null)
			{
				return;
			}
			if(_grid.CurrentCell.Renderer.Control == null)
			{
				return;
			}
			if(IsBadControl(_grid.CurrentCell.Renderer.Control))
			{
				return;
			}

			// Upper-casing runs before filtering, so a case-only change leaves newText equal to
			// text; that is why the condition below also checks UpperCasing.
			String text = _grid.CurrentCell.Renderer.ControlText;			
			String newText = "";

			if( UpperCasing(_grid.CurrentCell.ColIndex) )
			{
				text = text.ToUpper();
			}

			for(int x=0;x<text.Length;x++)
			{
				char c = text[x];
				if(!UIHelperFunctions.BadChar(c))
				{
					newText += String.Format("{0}",c);				
				}
			}
			
			if(newText != text || UpperCasing(_grid.CurrentCell.ColIndex))
			{
				// The caret is read before the text is replaced and moved back by the number of
				// removed characters. With the caret at 4 in "ab", code 1, "c", one character goes
				// and the caret returns to 3.
				int position = GetCaretPosition(_grid.CurrentCell.Renderer.Control,newText.Length - text.Length);
				_grid.CurrentCell.Renderer.ControlText = newText;
				SetCaretPosition(_grid.CurrentCell.Renderer.Control,position);
			}
		}

		private void Model_PasteCellText(object sender, GridPasteCellTextEventArgs e)
		{
			try
			{			
				GridCellRendererBase cell = _grid.GetCellRenderer(e.RowIndex,e.ColIndex);
				// && binds before ||, so a cell whose editor type is listed, or an exclusive combo
				// box, keeps the pasted text as it is.
				if(cell != null && IsBadControl(cell.Control) || (_grid[e.RowIndex,e.ColIndex].CellType == "ComboBox" && _grid[e.RowIndex,e.ColIndex].DropDownStyle == GridDropDownStyle.Exclusive))
				{
					return;
				}

				bool upperCase = false;
				string text = e.Text;
				if(UpperCasing(e.ColIndex))
				{
					text = text.ToUpper();
					upperCase = true;
				}

				string testString = text;
				string resultString = "";

				foreach(char c in testString.ToCharArray())
				{
					if(!UIHelperFunctions.BadChar(c))
					{
						resultString += String.Format("{0}",c);				
					}
				}
			
				if(resultString != testString || upperCase)
				{
					// A non-empty paste that filters down to nothing is refused with an error
					// naming the column's row-0 header text, instead of pasting an empty value.
					if(resultString.Length > 0)
					{
						e.Text = resultString;
					}
					else if(resultString.Length == 0 && e.Text.Length > 0)
					{
						string col =_grid[0,e.ColIndex].Text;
						throw new GridRowColumnException(e.RowIndex,e.ColIndex,String.Format(StringTable.GetString("PasteFailed"),e.Text,col),Sage.Data.AOF.RowColumnException.MessageType.OperationCanceled);
					}
				}
			}		
			catch(GridRowColumnException)
			{
				// Only the refusal above leaves the handler; any other failure, such as a metadata
				// lookup, is swallowed and the paste goes through unfiltered.
				throw;
			}
			catch
			{
			}
		}

		private void Model_SaveCellFormattedText(object sender, GridCellTextEventArgs e)
		{
			if(e.Style.CellModel is GridDropDownMonthCalendarCellModel)
			{
				ParseDateTime(e);
			}
		}
		private void Model_SaveCellText(object sender, GridCellTextEventArgs e)
		{
			if(e.Style.CellModel is GridDropDownMonthCalendarCellModel)
			{
				ParseDateTime(e);
			}
		}
		
		private bool UpperCasing(int colIndex)
		{
			// Translates the grid column index to a field index through the binder, then checks
			// that field's AlphaCapitals flag in the source table's metadata; a missing table or
			// field means no upper-casing.
			string mappingName = _grid.GridBoundColumns[_grid.Binder.ColIndexToField(colIndex)].MappingName;
			string sourceTableName = _agentControlExtender.GetSourceTableName(_grid);
			return UpperCasing(sourceTableName,mappingName);
		}
		
		private bool UpperCasing(string tableName, string mappingName)
		{
			bool returnValue = false;
			
			Sage.Data.CRE.IMetaDataTable table = _metaDataLoader.GetMetaData(tableName,_connectionType);
			if(table != null)
			{				
				Sage.Data.CRE.IDataField field = table[mappingName];
				if(field != null)
				{
					returnValue = field.AlphaCapitals;
				}
			}
			return returnValue;
		}
		private bool Undoing()
		{			
			bool returnValue = false;
			Sage.AOF.WorkingSet ws = new Sage.AOF.WorkingSet();
			Sage.Messaging.MessageResponseCollection responses = new Sage.Messaging.MessageResponseCollection(ws.MessageBoard(Sage.AOF.WorkingSetScope.Browse).SendMessage(new Sage.Messaging.MessageTypeDescriptor("IsPerformingUndo").Xml,_grid.DataSource));
			if(responses.SuccessCount == 1 && responses.Successes.Item(0) != null && responses.Successes.Item(0).ReturnParams.Count>0 && Convert.ToBoolean(responses.Successes.Item(0).ReturnParams.Find("IsPerformingUndo").Value))
			{											
				returnValue = true;
			}
			return returnValue;
		}
		
		private void ParseDateTime(GridCellTextEventArgs e)
		{
			try
			{
				// When the grid can parse the text with the cell's format, nothing is done and the
				// normal save runs. Only on failure does DateParser try, and a DateTime.MinValue
				// result counts as no date.
				GridCellValueConvert.Parse(e.Text,typeof(DateTime),null,e.Style.Format);
			}
			catch
			{
				DateTime date = DateParser.Parse(e.Text);
				if(date != DateTime.MinValue)
				{
					// Handled stops the grid's own conversion, because the parsed value is stored
					// directly.
					e.Handled = true;
					e.Style.CellValue = date;
				}
			}
		}
	
	}

	internal class ControlTextGuard : BaseGuard
	{
		private Control _control;
		private bool _upperCase = false;
		/// <summary>
		/// Set on Enter and cleared on Leave, so text assigned while the control lacks focus is not
		/// filtered.
		/// </summary>
		private bool _inControl = false;

		public ControlTextGuard(Control control,bool upperCase)
		{
			_control = control;
			_control.TextChanged += new EventHandler(control_TextChanged);
			_control.Enter +=new EventHandler(_control_Enter);
			_control.Leave +=new EventHandler(_control_Leave);
			_upperCase = upperCase;
		}

		private void control_TextChanged(object sender,EventArgs e)
		{
			if(IsBadControl((Control)sender))
			{
				return;
			}

			if(!_inControl)
			{
				return;
			}

			string newString = "";
			foreach(char c in ((Control)sender).Text.ToCharArray())
			{
				if(!UIHelperFunctions.BadChar(c))
				{
					newString += String.Format("{0}",c);				
				}				
			}			
			
			if(((Control)sender).Text != newString || _upperCase)
			{
				// Every character left is below 127, so ToUpper keeps the length and only removed
				// characters shift the caret.
				int position = GetCaretPosition((Control)sender,newString.Length - ((Control)sender).Text.Length);
				((Control)sender).Text = _upperCase ? newString.ToUpper() : newString;
				SetCaretPosition((Control)sender,position);
			}			
		}
		private void _control_Enter(object sender,EventArgs e)
		{
			_inControl = true;
		}

		private void _control_Leave(object sender,EventArgs e)
		{
			_inControl = false;
		}
	}

	public class UIHelperFunctions
	{
		public static bool  BadChar(int c)
		{			
			// Codes 9 to 13, 27 and 32 to 126 pass and all others are rejected: 'é' (233) is
			// dropped, while 'A' (65) and tab (9) stay. Callers pass chars, which convert to int
			// implicitly.
			if(	c <= 8 ||
				(c >= 14 && c <= 26) ||
				(c >= 28 && c <= 31) ||
				c >= 127
				)
			{				
				return true;
			}

			return false;
		}		
	}
}
