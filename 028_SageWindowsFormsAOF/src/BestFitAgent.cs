using System;
using System.ComponentModel;
using System.Windows.Forms;

using Sage.AOF;

namespace Sage.Windows.Forms.AOF
{
	/// <summary>
	/// Type-ahead over a list: the keys typed within BestFitInterval milliseconds of one another
	/// make a text, and the first row of the adapter whose value starts with it (ignoring case)
	/// becomes the current row. The adapter (an IBestFitAdapter in the working set under
	/// BestFitAdapterName) raises BestFit for each key, or for a whole text to find.
	/// </summary>
	[Category("Presentation"), Description("Moves to the first row whose value starts with the keys typed.")]
	public class BestFitAgent : Agent
	{
		private string _bestFitAdapterName = "BestFitAdapter";
		private int _bestFitInterval = 1000;
		private IBestFitAdapter _adapter;
		private string _typed = "";
		private DateTime _lastKey = DateTime.MinValue;

		protected override void OnActivate()
		{
			_adapter = (IBestFitAdapter)workingSet.GetValue(_bestFitAdapterName);
			_adapter.BestFit += new BestFitHandler(Adapter_BestFit);
		}

		[Category("Agent Properties"), Description("The workingset name of the best fit adapter")]
		public string BestFitAdapterName
		{
			get { return _bestFitAdapterName; }
			set { _bestFitAdapterName = value; }
		}

		[Category("Agent Properties"), Description("Milliseconds within which the keys typed make one text")]
		public int BestFitInterval
		{
			get { return _bestFitInterval; }
			set { _bestFitInterval = value; }
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && _adapter != null)
			{
				_adapter.BestFit -= new BestFitHandler(Adapter_BestFit);
			}
		}

		private void Adapter_BestFit(object sender, BestFitEventArgs e)
		{
			bool ignoreCase = e.IgnoreCase;
			if (e.EventType == BestFitType.Accumulate)
			{
				char key = e.KeyPressArgs.KeyChar;
				if (char.IsControl(key))
				{
					return;
				}
				DateTime now = DateTime.Now;
				if ((now - _lastKey).TotalMilliseconds > _bestFitInterval)
				{
					_typed = "";
				}
				_lastKey = now;
				_typed += key;
				e.FindString = _typed;
				ignoreCase = true;
				e.KeyPressArgs.Handled = true;
			}

			e.FindIndex = Find(sender, e.FindString, ignoreCase);
			if (e.FindIndex >= 0)
			{
				_adapter.SetCurrentRowIndex(sender, e.FindIndex);
			}
		}

		/// <summary>
		/// The first row whose value starts with the text; -1 when none does.
		/// </summary>
		private int Find(object o, string text, bool ignoreCase)
		{
			if (text == null || text.Length == 0)
			{
				return -1;
			}
			StringComparison comparison = ignoreCase ? StringComparison.CurrentCultureIgnoreCase : StringComparison.CurrentCulture;
			int count = _adapter.GetRowCount(o);
			for (int i = 0; i < count; i++)
			{
				string value = _adapter.GetRowValue(o, i);
				if (value != null && value.StartsWith(text, comparison))
				{
					return i;
				}
			}
			return -1;
		}
	}
}
