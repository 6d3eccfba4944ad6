using System.Collections;
using System.Windows.Forms;

namespace Sage.Windows.Forms.Shared
{
	/// <summary>
	/// Adds message filters to the application and takes them out again, keeping which are in: a
	/// filter added again while it is in is not added twice unless asked.
	/// </summary>
	public sealed class MessageFilterEntryHelper
	{
		private static ArrayList _filters = new ArrayList();

		private MessageFilterEntryHelper()
		{
		}

		public static void AddMessageFilter(IMessageFilter filter, bool allowDuplicate)
		{
			if (!allowDuplicate && _filters.Contains(filter))
				return;
			_filters.Add(filter);
			Application.AddMessageFilter(filter);
		}

		public static void RemoveMessageFilter(IMessageFilter filter)
		{
			if (!_filters.Contains(filter))
				return;
			_filters.Remove(filter);
			Application.RemoveMessageFilter(filter);
		}
	}
}
