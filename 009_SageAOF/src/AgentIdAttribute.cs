using System;
using Sage.Diagnostics;

namespace Sage.AOF
{
	/// <summary>
	/// This attribute identifies an agent by a known id
	/// for future reference.
	/// </summary>
	[AttributeUsage( AttributeTargets.Method )]
	public class AgentIdAttribute : Attribute
	{
		private string _agentID;
		
		/// <param name="agentId">
		///		a unique identifier for an agent.
		/// </param>
		public AgentIdAttribute( string agentId )
		{
			_agentID = agentId;
		}

		/// <summary>
		/// AgentID provides access to the id passed
		/// into the constructor.
		/// </summary>
		public string AgentID
		{
			get { return _agentID; }
		}
	}
}
