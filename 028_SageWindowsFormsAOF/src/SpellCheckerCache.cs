using System;
using System.Collections;
using System.Collections.Specialized;
using System.IO;
using System.Windows.Forms;

using Interop.SentryASC;
using Syncfusion.Windows.Forms.Grid;


namespace Sage.Windows.Forms.AOF
{
	internal class SpellCheckerCache
	{
		private StringCollection _autoIgnoreList = new StringCollection();

		public delegate void RefreshDictionaryHandler();
		
		#region FactorySpellChecker
		/// <summary>
		/// Fills the caller's variables: sid gets the new session, userLex the user lexicon id, and
		/// each main lexicon id is appended to lexIds, which must not be null and is not cleared
		/// first.
		/// </summary>
		public static SpellChecker GetInitializedSpellChecker(ref short sid, ref short userLex, ref ArrayList lexIds)
		{
			SpellCheckerClass	spellChecker;
			spellChecker = new SpellCheckerClass();
			// set the licence key
			int	key=0;
			spellChecker.SetKey(key);
			// The session must be open before any lexicon is opened, because every OpenLex call
			// takes its id.
			sid = spellChecker.OpenSession();
			
			// open the main lex files
			object mainLexFiles = null;
			object lexPath = null;
			spellChecker.GetMainLexFiles(ref mainLexFiles);
			spellChecker.GetMainLexPath(ref lexPath);
			// open them and store their ids
			string [] lexFiles = ((string)mainLexFiles).Split(',');
			foreach (string lex in lexFiles)
			{
				// The main lexicon setting is a comma-separated list of file names, each relative
				// to the main lexicon path.
				lexIds.Add(spellChecker.OpenLex(sid, Path.Combine((string)lexPath, lex), 0));
			}
			// open the user lex
			userLex = OpenUserLex(spellChecker, sid);
			return spellChecker;
		}
		/// <summary>
		/// Opens the user lexicon.
		/// </summary>
		public static short OpenUserLex(SpellChecker spellChecker, short sid)
		{
			short userLex = 0;
			
			object userLexName = null;
			object userLexPath = null;
			spellChecker.GetSelUserLexFile(ref userLexName);
			spellChecker.GetUserLexPath (ref userLexPath);
			// The user lexicon is opened in the same session as the main ones, so it is consulted
			// alongside them.
			userLex = spellChecker.OpenLex(sid, Path.Combine((string)userLexPath, (string)userLexName), 0);
			
			return userLex;
		}
		#endregion
		
		#region RefreshDictionary
		public event RefreshDictionaryHandler RefreshDictionary;

		public void OnRefreshDictionary()
		{
			// With no subscribers the event field is null, so raising it without this check would
			// throw.
			if(RefreshDictionary != null)
			{
				RefreshDictionary();
			}
		}
		#endregion

        #region AutoIgnoreList
		public StringCollection AutoIgnoreList
		{
			get{return _autoIgnoreList;}
			// The setter replaces the whole list, so anything added to the old list is dropped.
			set{_autoIgnoreList = value;}
		}


		#endregion

		#region Validation
		/// <summary>
		/// Parses through a string collection of column names to find out if the passed column index (grid column index) is part of those columns.
		/// This is used to validate that this column is part of the set of columns that need processing (e.g. spell-check).
		/// </summary>
		/// <param name="columnIndex">index of column</param>
		/// <param name="setOfValidColumns">list of column name</param>
		/// <param name="grid">Grid that holds the column</param>
		/// <returns>If you pass no setOfValidColumns, will return false</returns>
		public static bool ValidColumn(int columnIndex, StringCollection setOfValidColumns, GridDataBoundGrid grid)
		{
			// if there are no columns to check against, we can't tell, so return false
			if (setOfValidColumns == null || setOfValidColumns.Count == 0) return false;
			// do a quick inexpensive check (there can only be a handful of columns where this attribute will apply)...
			// if this item is not in the list, get out of here...
			bool isValidColumn = false;
			foreach (string columnName in setOfValidColumns)
			{
				// Every listed name is mapped to its grid index; the loop stops at the first
				// match.
				int intColIndex = grid.DataBoundGridModel.NameToColIndex(columnName);
				if (columnIndex == intColIndex)
				{
					isValidColumn = true;
					break;
				}
			}
			return isValidColumn;
		}
		#endregion
	}
}
