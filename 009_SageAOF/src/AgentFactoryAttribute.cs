using System;
using System.Threading;
using Sage.Activation;
using Sage.Diagnostics;

namespace Sage.AOF
{
	/// <summary>
	/// This attribute is applied to an agent factory type in order
	/// to identify it in some type of registration system.
	/// </summary>
	[AttributeUsage( AttributeTargets.Class )]
	public class AgentFactoryAttribute : Attribute
	{
		public AgentFactoryAttribute()
		{
		}
	}

	/// <summary>
	/// This class provides a location to slightly isolate
	/// the creation of an agent factory.
	/// </summary>
	internal class AgentFactoryCreator
	{
		private string _assembly;
		private string _type;
		private string _codebase;
		private IAgentFactory _factory;

		/// <summary>
		/// The constructor takes parameters that can be used to create
		/// an agent factory.
		/// </summary>
		/// <param name="assembly">The strong name of an assembly that has an agent factory type</param>
		/// <param name="type">A full type name of the agent factory</param>
		/// <param name="codebase">The codebase of the assembly</param>
		public AgentFactoryCreator( string assembly, string type, string codebase )
		{
			ArgumentValidator.ValidateNonEmptyString( assembly, "assembly", this.GetType().Name );
			ArgumentValidator.ValidateNonEmptyString( type, "type",  this.GetType().Name );
			
			_assembly = assembly;
			_type = type;
			// A null codebase is stored as empty, so the Length tests below need no null check.
			_codebase = codebase != null ? codebase : string.Empty;
		}

		/// <summary>
		/// This method creates an instance of an agent factory on
		/// demand.  If the agent factory was previously created,
		/// a reference to the previous instance will be returned.
		/// </summary>
		/// <returns>And instance of an agent factory</returns>
		public IAgentFactory GetFactory()
		{
			if ( _factory == null )
			{
				try
				{
					// With a codebase the assembly is loaded from that location. Without one it is
					// resolved by name alone.
					if ( _codebase.Length > 0 )
					{
						_factory = (IAgentFactory)TypeFactory.CreateDotNetComponent( _assembly, _type, _codebase );
					}
					else
					{
						_factory = (IAgentFactory)TypeFactory.CreateDotNetComponent( _assembly, _type );
					}
				}
				catch( Exception ex )
				{
					// The log message includes the codebase only when one was given.
					string errorMessage = null;

					if ( _codebase.Length > 0 )
					{
						errorMessage = string.Format( 
							Thread.CurrentThread.CurrentCulture,
							StringTable.GetString( "ErrorCreatingAgentWithCodebaseFormat" ), _assembly, _type, _codebase, ex.Message );
					}
					else
					{
						errorMessage = string.Format( 
							Thread.CurrentThread.CurrentCulture,
							StringTable.GetString( "ErrorCreatingAgentWithoutCodebaseFormat" ), _assembly, _type, ex.Message );
					}
					
					EventLogger.WriteMessage( this.GetType().Name, errorMessage, MessageType.Exception );
					
					// Rethrows the original exception after logging, keeping its stack trace.
					throw;
				}
			}

			return _factory;
		}
	}
}
