using System;
using System.Reflection;

namespace Sage.AOF
{
	/// <summary>
	/// This attribute signals that an assembly has
	/// AOF agents.  Adding this attribute to your code
	/// tells AOF to search the assembly for all types
	/// that are declared to be agents (i.e., there
	/// are sub-types of AOF.Agent)
	/// </summary>
	[AttributeUsage( AttributeTargets.Assembly )]
	public sealed class AgentLibraryAttribute : Attribute
	{
		public AgentLibraryAttribute()
		{
		}
	}
}
