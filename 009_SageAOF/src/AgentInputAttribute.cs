using System;
using System.Collections;

namespace Sage.AOF
{
	/// <summary>
	/// AgentInputAttribute is meant to be applied to
	/// a class that implements AOF.Agent.  It is accompanied
	/// by a OnActivate method and requires that you are explicit
	/// as to the name of the value you get from the working set,
	/// as well as the type.
	/// </summary>
	[AttributeUsage( AttributeTargets.Class )]
	public sealed class AgentInputAttribute : Attribute
	{
		private Hashtable _namesToTypes = new Hashtable();

		/// <param name="inputNames">comma delimitted list of names of the agent inputs (in the working set)</param>
		/// <param name="inputTypes">comma delimitted list of types of agent inputs</param>
		public AgentInputAttribute( string inputNames, string inputTypes )
		{
			// If either list is null, the attribute declares no inputs.
			if ( inputNames != null && inputTypes != null )
			{
				// Names and types are paired by position, e.g. "a,b" with "T1,T2" gives a→T1 and
				// b→T2. Entries are not trimmed.
				string[] delimNames = inputNames.Split(',');
				string[] delimTypes = inputTypes.Split(',');

				if ( delimNames.Length != delimTypes.Length )
				{
					throw new ArgumentException( StringTable.GetString( "InputNamesAndTypesDontMatch" ), "inputTypes" );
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
		/// name of the key and type of the agent input.
		/// </summary>
		public Hashtable NamesAndTypes
		{
			get { return _namesToTypes; }
		}
	}
}
