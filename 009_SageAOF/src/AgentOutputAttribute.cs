using System;
using System.Collections;

namespace Sage.AOF
{
	/// <summary>
	/// AgentOutputAttribute is meant to be applied to
	/// a class that implements AOF.Agent.  It is accompanied
	/// by a OnActivate method and requires that you are explicit
	/// as to the name of the value you put in the working set,
	/// as well as the type.
	/// </summary>
	[AttributeUsage( AttributeTargets.Class )]
	public sealed class AgentOutputAttribute : Attribute
	{
		private Hashtable _namesToTypes = new Hashtable();

		/// <param name="outputNames">comma delimitted list of names of the agent outputs (in the working set)</param>
		/// <param name="outputTypes">comma delimitted list of types of agent outputs</param>
		public AgentOutputAttribute( string outputNames, string outputTypes )
		{
			// If either list is null, the attribute declares no outputs.
			if ( outputNames != null && outputTypes != null )
			{
				// Names and types are paired by position. Entries are not trimmed.
				string[] delimNames = outputNames.Split(',');
				string[] delimTypes = outputTypes.Split(',');

				if ( delimNames.Length != delimTypes.Length )
				{
					throw new ArgumentException( StringTable.GetString( "OutputNamesAndTypesDontMatch" ), "outputTypes" );
				}

				for ( int i = 0; i < delimNames.Length; i++ )
				{
					// A repeated name throws.
					_namesToTypes.Add( delimNames[i], delimTypes[i] );
				}
			}
		}

		/// <summary>
		/// NamesAndTypes provides a Hashtable that has both the
		/// name of the key and type of the agent output.
		/// </summary>
		public Hashtable NamesAndTypes
		{
			get { return _namesToTypes; }
		}
	}

}
