/*
 * Groups sub-agents so that activating the composite activates each one in the order added, with
 * the same working set, and disposing it disposes each one.
 */
using System;
using System.Collections;
using System.ComponentModel;
using TS.MessageBoard;


namespace Sage.AOF
{
	[Category("Configuration")]
	[Description("Used to combine and sequence a set of sub-agents")]
	public class CompositeAgent : Agent, IDisposable
	{
		internal readonly ArrayList _subAgents = new ArrayList();
		public CompositeAgent() {}

		~CompositeAgent()
		{
			Dispose(false);
		}

		protected override void Dispose(bool disposing)
		{
			base.Dispose(disposing);

			// The finalizer passes false, so sub-agents are disposed only by an explicit Dispose
			// call.
			if(disposing)
			{
				// Every sub-agent must implement IDisposable, or this cast throws
				// InvalidCastException.
				foreach(IAgent agent in _subAgents)
					((IDisposable)agent).Dispose();
			}
		}

		public void AddAgent(IAgent agent)
		{
			_subAgents.Add(agent);
		}

		[Browsable(false)]
		public ArrayList SubAgents
		{
			get { return _subAgents; }
		}

		protected override void OnActivate()
		{
			foreach(IAgent agent in _subAgents)
				agent.Activate(workingSet);
		}
	}
}
