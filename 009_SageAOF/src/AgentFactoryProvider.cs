using System;
using System.IO;
using System.Threading;
using Sage.Diagnostics;
using System.Collections;
using System.Xml.XPath;

namespace Sage.AOF
{
	/// <summary>
	/// This class provides a mechanism to retrieve instances of
	/// agent factories.
	/// </summary>
	public class AgentFactoryProvider
	{
		private string _configurationPath;
		private Hashtable _agentFactoryCreators;

		/// <summary>
		/// Construct a provider with a configuration path that specifies
		/// one (or more) directory with configuration information.
		/// </summary>
		/// <param name="configurationPath">The configuration path specifies the directory (or directories) that have configuration information</param>
		public AgentFactoryProvider( string configurationPath )
		{
			_configurationPath = configurationPath;
		}

		/// <summary>
		/// Get an agent factory someone has registered by specifiying the agent
		/// factory id associated with an agent factory.  If the agent factory
		/// has previously been provided, a reference to the previous instance
		/// is returned, otherwise a new instance of the agent factory is created
		/// and returned.
		/// </summary>
		/// <param name="factoryId">The id of factory.</param>
		/// <returns>An instance (or reference) to an agent factory</returns>
		public IAgentFactory GetFactory( string factoryId )
		{
			CreateFactories();

			IAgentFactory agentFactory = null;

			// An unknown id returns null rather than throwing.
			if ( _agentFactoryCreators != null && _agentFactoryCreators.Contains( factoryId ) )
			{
				AgentFactoryCreator classFactory = (AgentFactoryCreator)_agentFactoryCreators[factoryId];

				agentFactory = classFactory.GetFactory();
			}

			return agentFactory;
		}

		/// <summary>
		/// This method creates all agent factories found in the configuration path.  But it must only do it once, 
		/// so the _agentFactoryCreators variable is used to keep track of whether or not it's been done already.
		/// </summary>
		private void CreateFactories()
		{
			// Checked on every call, so an empty path fails on first use and not at construction.
			ArgumentValidator.ValidateNonEmptyString( _configurationPath, "configurationPath",  this.GetType().Name );

			if ( _agentFactoryCreators == null )
			{
				string directory = Sage.Configuration.PathRegistrar.ResolveUrl( _configurationPath );

				if ( Directory.Exists( directory ) )
				{
					// Set before the files are read, so if a file fails to parse, later calls keep
					// the partial table and do not retry.
					_agentFactoryCreators = new Hashtable();

					string[] files = Directory.GetFiles( directory, "*.xml" );

					foreach ( string file in files )
					{
						XPathDocument doc = new XPathDocument( file );

						XPathNavigator nav = doc.CreateNavigator();

						XPathNodeIterator nodeIterator = nav.Select( @"//AgentFactories/AgentFactory" );

						while ( nodeIterator.MoveNext() )
						{
							string name = nodeIterator.Current.GetAttribute( "Name" , string.Empty );
							string assembly = nodeIterator.Current.GetAttribute( "Assembly" , string.Empty );
							string type = nodeIterator.Current.GetAttribute( "Type" , string.Empty );
							string codebase = nodeIterator.Current.GetAttribute( "Codebase" , string.Empty );

							// An entry missing Assembly or Type makes the creator throw here,
							// which stops the scan.
							AgentFactoryCreator classFactory = new AgentFactoryCreator( assembly, type, codebase );
							// A name repeated in the same or another file makes Hashtable.Add
							// throw.
							_agentFactoryCreators.Add( name, classFactory );
						}
					}
				}
				else
				{
					throw new DirectoryNotFoundException( string.Format( Thread.CurrentThread.CurrentCulture, StringTable.GetString( "DirectoryNotFoundFormat" ), directory ) );
				}
			}
		}
	}
}
