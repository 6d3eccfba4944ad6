using System;
using System.Collections.Specialized;
using System.Windows.Forms;
using System.Drawing;

namespace Sage.Windows.Forms.AOF
{
    #region Misspelled class
    /// <summary>
	/// Definition of each misspelled word in a grid
	/// </summary>
	/// <remarks>
	/// This class is internal as the use is contained entirely within the grid spell check render.
	/// </remarks>
	internal partial class MisspelledWord
	{
		/// <summary>The misspelled words</summary>
		private string _word;
        /// <summary>Whether the word fits in the grid cell</summary>
        private bool _validLine;
        /// <summary>The spelling suggestions</summary>
        private StringCollection _suggestions;
        /// <summary>The line to draw for the beginning of the word</summary>
        private Point _leftSide;
        /// <summary>The line to draw for the end of the word</summary>
        private Point _rightSide;
        /// <summary>The height of the word (does vary thru out the text)</summary>
        private int _wordHeight;
        /// <summary>The context menu for correcting the grid</summary>
        private ContextMenu _contextMenu;
        /// <summary>The spell checker for user interaction with the Grid renderer</summary>
        private ISpellCheckEngine _spellChecker;
        /// <summary>Misspelled word row index</summary>
        private int _row;
        /// <summary>Misspelled word column index</summary>
        private int _col;
        /// <summary>Cursor position in the column</summary>
        private int _cursor;

		public string Word
		{
			get { return _word; }
			set { _word = value; }
		}
		
        public StringCollection Suggestions
        {
            get { return _suggestions; }
            set { _suggestions = value; }
        }

        public int Row
        {
            get { return _row; }
            set { _row = value; }
        }
        public int Col
        {
            get { return _col; }
            set { _col = value; }
        }
        public int Cursor
        {
            get { return _cursor; }
            set { _cursor = value; }
        }

      	private void OnIgnoreAll(object sender, System.EventArgs e)
        {
            _spellChecker.IgnoreAll(this);
        }

        private void OnAddToDictionary(object sender, System.EventArgs e)
        {
            _spellChecker.AddToDictionary(this);
        }

        private void OnAutoCorrectWord(object sender, System.EventArgs e)
        {
            // The replacement is the clicked item's Text, so suggestion items must carry the
            // suggestion text unchanged.
            _spellChecker.AutoCorrectWord(this, ((MenuItem)sender).Text);
        }

		private void OnCorrectWord(object sender, System.EventArgs e)
		{
            _spellChecker.CorrectWord(this, ((MenuItem)sender).Text);
		}

        public void Render(Graphics g)
        {
            // Nothing is drawn when the word does not fit in the cell.
            if (_validLine)
            {
                Pen p = new Pen(Brushes.Red, 1);
                // The squiggle spans two pixels either side of the left point's Y. The right
                // point's Y is not used, so the word is drawn on one line.
                int top = _leftSide.Y - 1, bottom = _leftSide.Y + 1;
                bool up = true;
                // Each segment is 3 pixels wide and the direction alternates. Example: from x=10
                // to 20, segments start at 10, 13, 16 and 19, so the last one ends at 22, up to 2
                // pixels past the right edge.
                for (int x = _leftSide.X; x < _rightSide.X; x += 3)
                {
                    if (up)
                    {
                        g.DrawLine(p, new Point(x, bottom), new Point(x + 3, top));
                    }
                    else
                    {
                        g.DrawLine(p, new Point(x, top), new Point(x + 3, bottom));
                    }
                    up = !up;
                }
            }
        }

		/// <summary>
		/// Checks if mouse over misspelled word.
		/// </summary>
		/// <param name="pt">mouse point</param>
		/// <returns>True if hit</returns>
		public bool MouseOverWord(Point pt)
		{
			bool hit = false;
            // The hit area reaches upward from the underline by the word height and spans the
            // underline's width.
            Rectangle hotSpot = new Rectangle(new Point(_leftSide.X, _leftSide.Y - _wordHeight), new Size(_rightSide.X - _leftSide.X, _wordHeight));
			if (hotSpot.Contains(pt))
			{
				//Found misspelled word, update context menu.
				UpdateContextMenu();
				hit = true;
			}

			return hit;
		}

		private void UpdateContextMenu()
		{
            // Cleared first; otherwise items from the previously hovered word would remain.
            _contextMenu.MenuItems.Clear();

            // add the suggestions
            foreach (string s in _suggestions)
            {
                // Null and empty suggestions are skipped here and in the auto-correct submenu, so
                // both lists stay identical. With no usable suggestion, the menu starts with a
                // separator.
                if (s != null && s.Length > 0)
                {
                    _contextMenu.MenuItems.Add(new MenuItem(s, new EventHandler(OnCorrectWord)));
                }
            }

            // add the separator
            _contextMenu.MenuItems.Add(new MenuItem("-"));

            // ignore all
            _contextMenu.MenuItems.Add(new MenuItem(StringTable.GetString("IgnoreAll"), new EventHandler(OnIgnoreAll)));

            // add to dictionary
            _contextMenu.MenuItems.Add(new MenuItem(StringTable.GetString("AddToDictionary"), new EventHandler(OnAddToDictionary)));

            // add the separator
            _contextMenu.MenuItems.Add(new MenuItem("-"));

            // auto-correct
            int autoIndex = _contextMenu.MenuItems.Add(new MenuItem(StringTable.GetString("AutoCorrect")));
            foreach (string s in _suggestions)
            {
                if (s != null && s.Length > 0)
                {
                    // Items go into the submenu of the auto-correct entry, found by the index its
                    // Add call returned.
                    _contextMenu.MenuItems[autoIndex].MenuItems.Add(new MenuItem(s, new EventHandler(OnAutoCorrectWord)));
                }
            }

            // we need to set the context menu for our spell checker
            _spellChecker.SetContextMenu(_contextMenu);
        }
	}
    #endregion
}
