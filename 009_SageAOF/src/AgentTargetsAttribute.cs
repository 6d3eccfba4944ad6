using System;
using System.Collections;

using Sage.Messaging;

namespace Sage.AOF
{
	/// <summary>
	/// AgentTargetsAttribute is to be applied to
	/// a class that implements AOF.Agent.  It is
	/// accompanied by methods that support AOF message
	/// passing, and will allow clients to send message
	/// to your agent.
	/// </summary>
	[AttributeUsage( AttributeTargets.Class, AllowMultiple=true )]
	public sealed class AgentTargetsAttribute : Attribute
	{
		private WorkingSetScope _scope = WorkingSetScope.Local;
		private ArrayList _targets;
		
		/// <param name="targetList">a string containing a delimited list of targets</param>
		/// <param name="scope">the working set scope the targets are registered in</param>
		public AgentTargetsAttribute( string targetList, WorkingSetScope scope )
		{
			_scope = scope;

			_targets = new ArrayList();

			if ( targetList != null )
			{
				// Names are trimmed, e.g. "Open, Close" gives "Open" and "Close".
				string[] splitTargets = targetList.Split(',');

				foreach ( string target in splitTargets )
				{
					_targets.Add( target.Trim() );
				}
			}
		}
		
		/// <param name="targetList">a string containing a delimited list of targets</param>
		public AgentTargetsAttribute( string targetList )
		{
			_targets = new ArrayList();

			if ( targetList != null )
			{
				string[] splitTargets = targetList.Split(',');

				foreach ( string target in splitTargets )
				{
					_targets.Add( target.Trim() );
				}
			}
		}

		/// <summary>
		/// TargetList property allows access to the trimmed target
		/// names that were passed to the constructor.
		/// </summary>
		public ArrayList TargetList
		{
			get { return _targets; }
		}
		
		public WorkingSetScope Scope
		{
			get { return _scope; }
		}
	}
}
