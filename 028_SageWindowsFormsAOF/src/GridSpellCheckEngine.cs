using System;
using System.Collections;
using System.Collections.Specialized;
using System.Threading;
using System.Windows.Forms;
using System.Drawing;

using Interop.SentryASC;

using Syncfusion.Windows.Forms.Grid;


namespace Sage.Windows.Forms.AOF
{
	/// <summary>
	/// Spell checks the cells of a data-bound grid in the background.
	/// </summary>
	internal class GridSpellCheckEngine : IDisposable, ISpellCheckEngine
	{
		private ArrayList _misspelledWords = new ArrayList();
		private StringCollection _checkTheseColumns = new StringCollection();
		private StringCollection _checkTheseCellTypes = new StringCollection();
		private Hashtable _autoCorrectList = new Hashtable();
		private GridDataBoundGrid _grid;
		private Interop.SentryASC.SpellChecker _spellChecker;
		private const int SSCE_IGNORE_ACTION = 105;
		private const int COMPLETE = 0x40;
		private short _sid = 0;
		private short _userLexId = 0;
		private ArrayList _lexIds = new ArrayList();
		private Hashtable _cellToMisspelledWords = new Hashtable();
		private SpellCheckerCache _spellCheckerCache;
		private System.Windows.Forms.Timer _spellCheckTimer = new System.Windows.Forms.Timer();
		private ArrayList _checkTheseCells = new ArrayList();
		
		public GridSpellCheckEngine(GridDataBoundGrid grid, SpellCheckerCache spellCheckerCache)
		{
			_grid = grid;

			// Get the SpellChecker session
			_spellChecker = SpellCheckerCache.GetInitializedSpellChecker(ref _sid, ref _userLexId, ref _lexIds);

			// Initial the entire list with all rows/cols for checking
			// This will be done immediately on startup launch
			CreateInitialList();

			// Setup the timer, which will timeout to check the cells added to the _checkTheseCells list
			_spellCheckTimer.Interval = 10; // Super fast first time startup.
			_spellCheckTimer.Tick += new EventHandler(_spellCheckTimer_Tick);

			// Hook up cell change event to delayed re-check
			((GridModel)_grid.DataBoundGridModel).SaveCellInfo += new GridSaveCellInfoEventHandler(DataBoundGridModel_SaveCellInfo);

			// Start it up
			_spellCheckTimer.Start();

			// Keep a reference to this wrapper here
			_spellCheckerCache = spellCheckerCache;
			
			// If the spell checker cache wasn't supplied, just throw an exception.
			if (_spellCheckerCache == null)
			{
				throw new ArgumentException("Spell Checker Cache object cannot be null.");
			}

			// Add an event handler for the OnRefreshDictionary event
			spellCheckerCache.RefreshDictionary += new SpellCheckerCache.RefreshDictionaryHandler(spellCheckerCache_OnRefreshDictionary);
		}

		#region public StringCollection CheckTheseColumns
		/// <summary>
		/// If build this list of columns yourself, then the spell checker will ONLY check this list
		/// of columns. It will no longer check the list of columns generated from the ColumnModel. To
		/// clear this list, you simply call clear on the list, and the spell checker will then use the
		/// system generated list of columns.
		/// </summary>
		public StringCollection CheckTheseColumns
		{
			set
			{
				_checkTheseColumns = value;
			}
			get
			{
				return _checkTheseColumns;
			}
		}
		#endregion

		#region public StringCollection CheckTheseCellTypes
		/// <summary>
		/// Set this value if you wish to supply your own list of cell types to spell check.
		/// </summary>
		public StringCollection CheckTheseCellTypes
		{
			set
			{
				_checkTheseCellTypes = value;
			}
			get
			{
				return _checkTheseCellTypes;
			}
		}
		#endregion
		
		#region public void DetectErrors(MouseEventArgs e)
		/// <summary>
		/// Call this function on the mouse-move event to determine if there are any spelling errors under
		/// the mouse pointer.
		/// </summary>
		/// <param name="e">This is the mouse event args from the event.</param>
		public void DetectErrors(MouseEventArgs e)
		{
			// Stops at the first word that reports the pointer is over it.
			foreach(MisspelledWord current in _misspelledWords)
			{
				if (current.MouseOverWord(new Point(e.X, e.Y)))
				{
					break;
				}
			}
		}

		#endregion

		#region public void StartOver()
		/// <summary>
		/// Drops all results and queues every cell again for checking.
		/// </summary>
		public void StartOver()
		{
			// Clear the hash table
			_cellToMisspelledWords.Clear();
			
			// Clear the misspelled words list
			_misspelledWords.Clear();
			
			// Clear the full list of cells to spell check
			this._checkTheseCells.Clear();
			
			// Initial the entire list with all rows/cols for checking
			// This will be done immediately on startup launch
			CreateInitialList();
		}
		#endregion
			
		#region public void UpdatePoints(bool currentcell)
		public void UpdatePoints(bool currentcell)
		{
			// Recalculates positions only for the current cell's words, looked up by the "row,col"
			// key.
			object list = _cellToMisspelledWords[string.Format("{0},{1}", this._grid.CurrentCell.RowIndex, this._grid.CurrentCell.ColIndex)];
			if (list != null)
			{
				CalcWords((ArrayList)list);
			}
		}
		#endregion

		#region public void UpdatePoints()
		public void UpdatePoints()
		{
			try
			{	
				CalcWords(_misspelledWords);
			}
			catch(Exception e)
			{
				MessageBox.Show(e.Message);
			}
		}
		#endregion

		#region public void ApplyAutoCorrections()
		public void ApplyAutoCorrections()
		{
			string currentText = this._grid.Model[this._grid.CurrentCell.RowIndex, this._grid.CurrentCell.ColIndex].Text;
			// Splits on single spaces only, so a word with punctuation attached does not match an
			// auto-correct key. Empty entries are kept, so Join restores the original spacing.
			string[] words = currentText.Split(new char[]{' '});
			for (int i = 0; i < words.Length; i++)
			{
				string temp = (string)this._autoCorrectList[words[i]];
				if (temp != null)
				{
					words[i] = temp;
				}
			}
			string correctedText = string.Join(" ", words);
			this._grid.Model[this._grid.CurrentCell.RowIndex, this._grid.CurrentCell.ColIndex].Text = correctedText;
			RecheckCell(this._grid.CurrentCell.RowIndex, this._grid.CurrentCell.ColIndex);
			this._grid.Refresh();
		}
		#endregion

		#region public void RenderMisspelledWords(Graphics g)
		public void RenderMisspelledWords(Graphics g)
		{
			foreach(MisspelledWord current in this._misspelledWords)
			{
				current.Render(g);
			}
		}
		#endregion

		#region private void spellCheckerCache_OnRefreshDictionary()
		/// <summary>
		/// Reopens the user lexicon so words added through any engine sharing the cache are picked
		/// up.
		/// </summary>
		private void spellCheckerCache_OnRefreshDictionary()
		{
			SpellChecker temp = this._spellChecker;
			temp.CloseLex(this._sid, this._userLexId);
			this._userLexId = SpellCheckerCache.OpenUserLex(temp, this._sid);
		}
		#endregion

		#region private bool CheckCell(ArrayList misspelledWords, Hashtable cellWordHash, int i, int j)
		/// <summary>
		/// Performs the spell check on a specific cell.
		/// </summary>
		/// <param name="misspelledWords">List that receives the misspelled words found.</param>
		/// <param name="cellWordHash">Optional per-cell cache of misspelled words.</param>
		/// <param name="i">Row index.</param>
		/// <param name="j">Column index.</param>
		/// <returns>True if any misspelled word was found.</returns>
		private bool CheckCell(ArrayList misspelledWords, Hashtable cellWordHash, int i, int j)
		{
			// Dirty cell flag
			bool dirty = false;
			
			object curpos = null;

			object fBadWord = null;
			object type = null;
			
			bool exitloop = false;
			// CheckString is called repeatedly on the same text, each call resuming from curpos.
			// The loop ends on a negative result or when the COMPLETE bit (0x40) is set.
			while (!exitloop)
			{
				// Get the text from the cell
				string text = this._grid.Model[i, j].Text;
				
				// Send the text off to the spell checker, and store off the results.
				int result = this._spellChecker.CheckString(this._sid, text, ref curpos, ref fBadWord, ref type);
				if (result < 0)
				{
					exitloop = true;
				}
				else if((result & COMPLETE) == COMPLETE)
				{
					exitloop = true;
				
				}
				else
				{
					// FBadWord is incorrectly spelled
					// CurPos is a long that represents the problem word's position in the string that was passed

					// Get the byte cursor
					int cursor = (int)Convert.ChangeType(curpos, typeof(int));

					// Only perform check if it's not in the ignore list
					if (!this._spellCheckerCache.AutoIgnoreList.Contains(fBadWord.ToString()))
					{
						MisspelledWord misWord = new MisspelledWord(this);
						misWord.Row = i;
						misWord.Col = j;
						misWord.Cursor = cursor;
						misWord.Word = fBadWord.ToString();

						// Figure out the bounds of the cell rectangle
						Rectangle rect = this._grid.GetCellRenderer(misWord.Row, misWord.Col).GetCellClientRectangle(misWord.Row, misWord.Col, 
							this._grid.Model[misWord.Row, misWord.Col], true);

						// Need to get all of the text needed to compute the cell rectangle points
						string cellText = this._grid.Model[misWord.Row, misWord.Col].Text;

						string fontName = this._grid.Model[misWord.Row, misWord.Col].Font.Facename;
						float fontSize = this._grid.Model[misWord.Row, misWord.Col].Font.Size;

						// Compute the morse points for the rectangle. This works for both 1 and 2 line grids.
						misWord.CalculatePoints(this._grid.CreateGraphics(), rect, cellText, fontName, fontSize);
						
						// Get and add suggestions
						GetSuggestions(misWord);

						// Add to the master list of misspelled words
						misspelledWords.Add(misWord);

						// Add the misspelled word to the individual cell word hash
						if (cellWordHash != null)
						{
							// The per-cell table is keyed "row,col", the same format RecheckCell
							// and UpdatePoints(bool) use for lookups.
							UpdateCache(cellWordHash, i, j, misWord);
						}
						
						// Reset to true
						dirty = true;
					}

					// Moves the cursor past the word just reported so the next call resumes after
					// it. For example, a bad word at 4 with length 5 resumes at 9. This also
					// happens for auto-ignored words, otherwise the same word would be returned
					// forever.
					curpos = (((int)Convert.ChangeType(curpos, typeof(int))) + fBadWord.ToString().Length).ToString();
				}
			}
			return dirty;
		}
		#endregion

		#region private void GetSuggestions(MisspelledWord misWord)
		private void GetSuggestions(MisspelledWord misWord)
		{
			// Create the object array
			object[] suggestions = new object[5];
			object[] weights = new object[5];

			object vsuggestions = suggestions; // Convert to object type as parameters are defined as object not object[]

			object vweights = weights;

			// Getting the suggestions
			this._spellChecker.Suggest(this._sid, misWord.Word, (short)50, ref vsuggestions, 
				ref vweights, (short)5);

			// Reads the array the call handed back through the ref parameter, not the local array
			// created above.
			foreach(string suggestion in (object[])vsuggestions)
			{
				misWord.Suggestions.Add(suggestion);
			}
		}
		#endregion

		#region private void RecheckCell(int row, int col)
		private void RecheckCell(int row, int col)
		{
			ArrayList cellWords = new ArrayList();

			// A null table is passed so CheckCell fills only the local list; this method then
			// replaces the cell's entry itself.
			CheckCell(cellWords, null, row, col);

			// Remove the existing cell data from the misspelled word list, before adding
			// in the newly found words.
			string key = string.Format("{0},{1}", row, col);
			
			// Old words for the cell must leave the master list before the new ones are added, or
			// stale underlines would stay drawn.
			if (_cellToMisspelledWords.Contains(key))
			{
				ArrayList list = (ArrayList)_cellToMisspelledWords[key];
				
				// Now remove all of the words from the master list of misspelled words
				foreach(MisspelledWord word in list)
				{
					_misspelledWords.Remove(word);
				}
				
				// Now remove from the hash table
				_cellToMisspelledWords.Remove(key);
			}
			
			// Add the new misspelled words to the list
			if (cellWords.Count > 0)
			{
				// Add it to the hashtable
				_cellToMisspelledWords.Add(key, cellWords);

				// Add to the master list
				foreach(MisspelledWord word in cellWords)
				{
					_misspelledWords.Add(word);
				}
			}
		}
		#endregion

		#region private void Recheck(MisspelledWord word)
		private void Recheck(MisspelledWord word)
		{
			RecheckCell(word.Row, word.Col);

			this._grid.Refresh();

			this._grid.CurrentCell.EndEdit();
		}
		#endregion

		#region private static void UpdateCache(Hashtable cellWordHash, int i, int j, MisspelledWord word)
		private static void UpdateCache(Hashtable cellWordHash, int i, int j, MisspelledWord word)
		{
			string key = string.Format("{0},{1}", i, j);
			if (cellWordHash.Contains(key))
			{
				ArrayList list = (ArrayList)cellWordHash[key];
				if (!list.Contains(word))
				{
					list.Add(word);
				}
			}
			else
			{
				ArrayList misspelledWords = new ArrayList();
				misspelledWords.Add(word);
				cellWordHash.Add(key, misspelledWords);
			}
		}
		#endregion

		#region public void SetContextMenu(ContextMenu menu)
		public void SetContextMenu(ContextMenu menu)
		{
			this._grid.ContextMenu = menu;
		}
		#endregion

		#region public void IgnoreAll(MisspelledWord word)
		public void IgnoreAll(MisspelledWord word)
		{
			this._spellCheckerCache.AutoIgnoreList.Add(word.Word);
			
			Recheck(word);
		}
		#endregion

		#region public void AddToDictionary(MisspelledWord word)
		public void AddToDictionary(MisspelledWord word)
		{
			object userLexFile = null;

			// User lex file
			this._spellChecker.GetSelUserLexFile(ref userLexFile);

			//The GetLexID gets the lex ID of .LEX name
			short userLexId = this._spellChecker.GetLexId(((string)userLexFile));
			

			// Shut down the lexicon
			this._spellChecker.CloseLex(this._sid, this._userLexId);

			// Add the misspelled word to the dictionary
			this._spellChecker.AddToLex(this._spellChecker.GetSid(), userLexId, word.Word,
					(short)SSCE_IGNORE_ACTION,null);
			
			// Open the lexicon again
			this._userLexId = SpellCheckerCache.OpenUserLex(this._spellChecker, this._sid);

			// Refresh the cache
			this._spellCheckerCache.OnRefreshDictionary();

			Recheck(word);
		}
		#endregion

		#region public void CorrectWord(MisspelledWord word, string newWord)
		/// <summary>
		/// Corrects a single word by replacing the misspelled word with the new word.
		/// </summary>
		/// <param name="word">Bad word to replace.</param>
		/// <param name="newWord">Good word to replace with.</param>
		public void CorrectWord(MisspelledWord word, string newWord)
		{
			object text = this._grid.Model[word.Row, word.Col].Text;

			// The word is replaced at the character position recorded when it was found, so the
			// cell text must not have changed since the check.
			this._spellChecker.ReplaceStringWord(this._sid, ref text, 
				this._grid.Model[word.Row, word.Col].Text.Length, word.Cursor, newWord);

			this._grid.Model[word.Row, word.Col].Text = (string)text;

			Recheck(word);
		}
		#endregion

		#region public void AutoCorrectWord(MisspelledWord word, string newWord)
		/// <summary>
		/// Performs the correct, and then adds the word to the auto-correct list.
		/// Calling this function means that automatic corrections in your app have
		/// been applied. You can do that with the function ApplyAutoCorrections()
		/// in this class.
		/// </summary>
		/// <param name="word">Bad word to replace.</param>
		/// <param name="newWord">Good word to replace with.</param>
		public void AutoCorrectWord(MisspelledWord word, string newWord)
		{
			CorrectWord(word, newWord);
			
			// An existing auto-correction for this misspelling is replaced.
			this._autoCorrectList[word.Word] = newWord;
		}
		#endregion

		#region public void Dispose()
		public void Dispose()
		{
			// Stop the timer and detach event handlers
			_spellCheckTimer.Stop();
			_spellCheckTimer.Tick -= new EventHandler(_spellCheckTimer_Tick);
			_spellCheckTimer.Dispose();
			((GridModel)_grid.DataBoundGridModel).SaveCellInfo -= new GridSaveCellInfoEventHandler(DataBoundGridModel_SaveCellInfo);
			_spellCheckerCache.RefreshDictionary -= new SpellCheckerCache.RefreshDictionaryHandler(spellCheckerCache_OnRefreshDictionary);

			// Unload all of the extra lexicons
			foreach(short lexid in this._lexIds)
			{
				this._spellChecker.CloseLex(this._sid, lexid);
			}

			// Unload the user lexicon
			this._spellChecker.CloseLex(this._sid, this._userLexId);

			// Close the session
			this._spellChecker.CloseSession(this._sid);
		}
		#endregion

		#region private void _spellCheckTimer_Tick(object sender, System.EventArgs e)
		/// <summary>
		/// Checks at most one queued cell per tick so the UI thread stays responsive. The interval
		/// is 10 ms while work remains and 1000 ms when idle.
		/// </summary>
		private void _spellCheckTimer_Tick(object sender, System.EventArgs e)
		{
			if (_checkTheseCells.Count != 0)
			{
				// Take the first one on the list
				long compoundKey = (long)_checkTheseCells[0];
				// The queued key packs the row into the high 32 bits and the column into the low
				// 32; casting to int keeps the low half, so the column comes out first. For
				// example, row 3, column 5 is 0x0000000300000005.
				int col = (int)compoundKey;
				compoundKey >>= 32;
				int row = (int)compoundKey;

				// Is the cell one of the correct column indexes?
				if (SpellCheckerCache.ValidColumn(col, CheckTheseColumns, _grid) &&
					_checkTheseCellTypes.Contains(this._grid.Model[row, col].CellType))
				{

					if (CheckCell(this._misspelledWords, this._cellToMisspelledWords, row, col))
					{
						this._grid.Refresh();
					}
				}

				// Always remove
				_checkTheseCells.RemoveAt(0);

				// Speed it up so that initial startup doesn't take as long
				_spellCheckTimer.Interval = 10;
			}
			else
			{
				// Slow it back down so that we don't thrash the app
				_spellCheckTimer.Interval = 1000;
			}
			
			// Positions are recalculated on every tick, including idle ones, so underlines follow
			// scrolling and resizing.
			UpdatePoints();
		}
		#endregion

		#region private void CreateInitialList()
		private void CreateInitialList()
		{
			// Loop through the entire grid, adding the list to the misspelled checker
			for (uint row = 1; row < this._grid.DataBoundGridModel.RowCount+1; row++)
			{
				for (uint col = 1; col < this._grid.DataBoundGridModel.ColCount+1; col++)
				{
					// The row goes in the high 32 bits and the column in the low 32, matching the
					// decoding in the timer tick. The uint loop counters keep the OR from
					// sign-extending into the row half.
					long compoundKey = row;
					compoundKey <<= 32;
					compoundKey |= col;

					_checkTheseCells.Add(compoundKey);
				}
			}
		}
		#endregion	

		#region private void CalcWords(ArrayList list)
		private void CalcWords(ArrayList list)
		{
			foreach(MisspelledWord word in list)
			{
				// Figure out the bounds of the cell rectangle
				Rectangle rect = this._grid.GetCellRenderer(word.Row, word.Col).GetCellClientRectangle(word.Row, word.Col, 
					this._grid.Model[word.Row, word.Col], true);

				word.CalculatePoints(this._grid.CreateGraphics(), rect, this._grid.Model[word.Row, word.Col].Text, 
					this._grid.Model[word.Row, word.Col].Font.Facename, this._grid.Model[word.Row, word.Col].Font.Size);
			}
		}
		#endregion

		#region private void DataBoundGridModel_SaveCellInfo(object sender, GridSaveCellInfoEventArgs e)
		private void DataBoundGridModel_SaveCellInfo(object sender, GridSaveCellInfoEventArgs e)
		{
			// The cell is rechecked right away so its underlines match the saved text before the
			// next timer tick.
			RecheckCell(e.RowIndex, e.ColIndex);

			// Update the queue with the row/col to be re-checked.
			long compoundKey = (uint)e.RowIndex;
			compoundKey <<= 32;
			compoundKey |= (uint)e.ColIndex;
			// Inserting at the front makes the timer look at this cell next, ahead of any cells
			// still waiting from startup.
			_checkTheseCells.Insert(0, compoundKey);
		}
		#endregion
			
		#region private delegate void RefreshRow();
		private delegate void RefreshRow();
		#endregion
	}
}
