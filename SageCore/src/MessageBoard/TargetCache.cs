using System;
using System.Collections;
using Sage.Messaging;

namespace TS.MessageBoard
{
	/// <summary>
	/// Running targets per message id, in the order they were added. A target is held once per id.
	/// </summary>
	public class TargetCache : ITargetCache
	{
		private readonly Hashtable _targets = new Hashtable();

		public void AddRunningTarget(string messageId, object target)
		{
			Sage.Diagnostics.ArgumentValidator.ValidateNonEmptyString(messageId, "messageId", "TargetCache");
			Sage.Diagnostics.ArgumentValidator.ValidateNonNullReference(target, "target", "TargetCache");
			lock (_targets)
			{
				ArrayList list = (ArrayList)_targets[messageId];
				if (list == null)
				{
					list = new ArrayList();
					_targets.Add(messageId, list);
				}
				if (!list.Contains(target))
				{
					list.Add(target);
				}
			}
		}

		public void RemoveRunningTarget(string messageId, object target)
		{
			lock (_targets)
			{
				ArrayList list = (ArrayList)_targets[messageId];
				if (list != null)
				{
					list.Remove(target);
					if (list.Count == 0)
					{
						_targets.Remove(messageId);
					}
				}
			}
		}

		/// <summary>
		/// A copy of the targets for the id, so a target may add or remove targets while it runs.
		/// </summary>
		internal object[] GetRunningTargets(string messageId)
		{
			lock (_targets)
			{
				ArrayList list = (ArrayList)_targets[messageId];
				return list == null ? new object[0] : list.ToArray();
			}
		}
	}
}
