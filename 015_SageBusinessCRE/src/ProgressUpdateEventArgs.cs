using System;

namespace Sage.Business.CRE
{
	/// <summary>
	/// Contains all the information for the ProgressUpdate Event
	/// </summary>
	public class ProgressUpdateEventArgs : EventArgs
	{
		/// <summary>
		/// indicates whether or not the progress bar info was updated
		/// </summary>
		private bool _progressBarUpdate = false ;
		/// <summary>
		/// the current value of the progress bar
		/// </summary>
		private int _progressBarCurrentValue = 0 ;
		/// <summary>
		/// the increment value of the progress bar
		/// </summary>
		private int _progressBarIncrementValue = 0 ;
		/// <summary>
		/// the maximum value of the progress bar
		/// </summary>
		private int _progressBarMaximumValue = 0 ;

		/// <summary>
		/// indicates whether or not the timer was updated
		/// </summary>
		private bool _timeEstimateUpdate = false ;
		/// <summary>
		/// indicates whether of not the timer should be displayed
		/// </summary>
		private bool _displayTimeEstimate = false ;
		/// <summary>
		/// the timer value to display
		/// </summary>
		private int _timeEstimate = 0 ;

		/// <summary>
		/// indicates whether or not the current move action was updated
		/// </summary>
		private bool _currentActionUpdate = false ;
		/// <summary>
		/// the current move action
		/// </summary>
		private MoveAction _currentAction ;

		/// <summary>
		/// indicates a move run finished
		/// </summary>
		private bool _runDone = false ;

		/// <summary>
		/// the time the move has taken so far
		/// </summary>
		private TimeSpan _processTime = TimeSpan.Zero ;

		/// <summary>
		/// Whether or not the progress bar information was changed
		/// </summary>
		public bool ProgressBarUpdate
		{
			get
			{
				return _progressBarUpdate ;
			}
		}

		/// <summary>
		/// Indicates wheter or not the Current Action is updated
		/// </summary>
		public bool CurrentActionUpdate
		{
			get
			{
				return _currentActionUpdate ;
			}
		}

		/// <summary>
		/// Indicates whether or not the time estimate info was changed
		/// </summary>
		public bool TimeEstimateUpdate
		{
			get
			{
				return _timeEstimateUpdate ;
			}
		}

		/// <summary>
		/// the current value of the progress bar
		/// </summary>
		public int ProgressBarCurrentValue
		{
			get
			{
				return _progressBarCurrentValue ;
			}

			// Setting any of the three progress bar values raises ProgressBarUpdate; it is never
			// reset, so one args object reports every value set on it.
			set
			{
				_progressBarCurrentValue = value ;
				// flag the update is true
				_progressBarUpdate = true ;
			}
		}

		/// <summary>
		/// the increment value of the progress bar
		/// </summary>
		public int ProgressBarIncrementValue
		{
			get
			{
				return _progressBarIncrementValue ;
			}

			set
			{
				_progressBarIncrementValue = value ;
				// flag the update is true
				_progressBarUpdate = true ;
			}
		}

		/// <summary>
		/// the maximum value of the progress bar
		/// </summary>
		public int ProgressBarMaximumValue
		{
			get
			{
				return _progressBarMaximumValue ;
			}

			set
			{
				_progressBarMaximumValue = value ;
				// flag the update is true
				_progressBarUpdate = true ;
			}
		}

		/// <summary>
		/// indicates whether of not the timer should be displayed
		/// </summary>
		public bool DisplayTimeEstimate
		{
			get
			{
				return _displayTimeEstimate ;
			}

			// Setting either the display flag or the estimate raises TimeEstimateUpdate, even when
			// the value is unchanged.
			set
			{
				_displayTimeEstimate = value ;
				// flag the update is true
				_timeEstimateUpdate = true ;
			}
		}

		/// <summary>
		/// the timer value to display
		/// </summary>
		public int TimeEstimate
		{
			get
			{
				return _timeEstimate ;
			}

			set
			{
				_timeEstimate = value ;
				// flag the update is true
				_timeEstimateUpdate = true ;
			}
		}

		/// <summary>
		/// flag to say, "I'm done!" :-)
		/// </summary>
		public bool RunDone
		{
			get
			{
				return _runDone ;
			}

			// RunDone raises no update flag; listeners must check it on its own.
			set
			{
				_runDone = value ;
			}
		}

		/// <summary>
		/// the current move action
		/// </summary>
		public MoveAction CurrentMoveAction
		{
			get
			{
				return _currentAction ;
			}

			// CurrentMoveAction defaults to Reading, the first enum value, until it is set; only
			// setting it raises CurrentActionUpdate.
			set
			{
				_currentAction = value ;
				// flag that the update is true
				_currentActionUpdate = true ;
			}
		}

		// Names of other versions (036's move page): the action, the item counts and the time so far.
		public MoveAction MoveAction { get { return _currentAction ; } }
		public int TotalNumberOfItems { get { return _progressBarMaximumValue ; } }
		public int ItemBeingProcessed { get { return _progressBarCurrentValue ; } }
		public TimeSpan ProcessTime { get { return _processTime ; } set { _processTime = value ; } }
	}
}
