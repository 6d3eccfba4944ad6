using System;
using System.Windows.Forms;

namespace Sage.Windows.Forms.AOF
{
	/// <summary>
	/// This class defines needed information for doing type aheads (using the keyboard to select an item in a list, such as the current row in a grid
	/// </summary>
	public class BestFitEventArgs : System.EventArgs
	{
		/// <summary>
		/// -1 means no match; the handler sets it when it finds one.
		/// </summary>
		private int _findIndex = -1;
		private string _findString = "";
		private bool _ignoreCase = false;
		private KeyPressEventArgs _keyPressEventArgs;
		private BestFitType _bestFitType;

		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="findString">string on which to search</param>
		/// <param name="ignoreCase">whether or not to ignore case on the search</param>
		public BestFitEventArgs(string findString, bool ignoreCase)
		{
			this._findString = findString;
			this._ignoreCase = ignoreCase;
			// This constructor leaves KeyPressArgs null.
			_bestFitType = BestFitType.SimpleString;
		}

		/// <summary>
		/// constructor
		/// </summary>
		/// <param name="args">the keypress arguments that happen to be in the grid control</param>
		public BestFitEventArgs(KeyPressEventArgs args)
		{
			this._keyPressEventArgs = args;
			// This constructor leaves FindString empty and IgnoreCase false, so handlers must read
			// the typed character from KeyPressArgs.
			_bestFitType = BestFitType.Accumulate;
		}

		#region Properties
		/// <summary>
		/// This is where the event handler finds the best fit
		/// Can be set from event handler
		/// </summary>
		public int FindIndex
		{
			get {return _findIndex;}
			set {_findIndex = value;}
		}

		/// <summary>
		/// Can be modified by the event handler to return a sentence shortened from the full string
		/// that matches a valid entry value
		/// If the event handler shortens the FindString, the display column will match
		/// </summary>
		public string FindString
		{
			get {return _findString;}
			set {_findString = value;}
		}

		/// <summary>
		/// Tells the caller to ignore the case of the characters when searching for a best fit
		/// </summary>
		public bool IgnoreCase
		{
			get {return _ignoreCase;}
		}

		/// <summary>
		/// The arguments for keypress events used for accumulate type events
		/// </summary>
		public KeyPressEventArgs KeyPressArgs
		{
			get { return _keyPressEventArgs; }
		}

		/// <summary>
		/// Identifies which type of event this is
		/// </summary>
		public BestFitType EventType
		{
			get {return _bestFitType;}
		}
		#endregion
	}
}
