using System;
using System.Collections.Specialized;
using System.Drawing;
using System.Windows.Forms;

namespace Sage.Windows.Forms.AOF
{
	internal partial class MisspelledWord
	{
		/// <summary>
		/// A misspelled word found by the spell check engine, whose menu commands it carries out.
		/// </summary>
		public MisspelledWord(ISpellCheckEngine spellChecker)
		{
			_spellChecker = spellChecker;
			_suggestions = new StringCollection();
			_contextMenu = new ContextMenu();
		}

		/// <summary>
		/// Finds where the word (at Cursor in the cell's text) lies as the cell lays the text out
		/// in its rectangle, wrapping it as needed: the squiggle runs under it from its left to
		/// its right edge, and the word's height is its hot spot. A word outside the rectangle
		/// gets no squiggle.
		/// </summary>
		public void CalculatePoints(Graphics g, Rectangle rect, string text, string fontName, float size)
		{
			_validLine = false;
			if (g == null || text == null || _word == null || _cursor < 0 || _cursor + _word.Length > text.Length || rect.Width <= 0 || rect.Height <= 0)
			{
				return;
			}

			using (Font font = new Font(fontName, size))
			using (StringFormat format = new StringFormat())
			{
				format.SetMeasurableCharacterRanges(new CharacterRange[] { new CharacterRange(_cursor, _word.Length) });
				Region[] regions = g.MeasureCharacterRanges(text, font, rect, format);
				if (regions.Length == 0)
				{
					return;
				}
				RectangleF bounds = regions[0].GetBounds(g);
				regions[0].Dispose();
				if (bounds.Width <= 0 || bounds.Height <= 0)
				{
					return;
				}
				_wordHeight = (int)Math.Ceiling(bounds.Height);
				_leftSide = new Point((int)bounds.Left, (int)bounds.Bottom);
				_rightSide = new Point((int)Math.Ceiling(bounds.Right), (int)bounds.Bottom);
				_validLine = rect.Contains(_leftSide.X, _leftSide.Y - 1);
			}
		}
	}
}
