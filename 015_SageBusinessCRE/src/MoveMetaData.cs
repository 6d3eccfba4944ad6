using System;
using System.Collections;
using System.Xml;
using System.Reflection;
using System.IO;
using Sage.AOF;
using Sage.Configuration;
using Sage.Data.AOF;

namespace Sage.Business.CRE
{
	/// <summary>
	/// MoveMetaData class holds the meta data associated with a move.
	/// </summary>
	internal class MoveMetaData
	{
		/// <summary>
		/// Used when validation of the node fails.
		/// </summary>
        private static bool _isNodeValid = true;

		/// <summary>
		/// Object that implements IMoveData
		/// </summary>
        private IMoveData _moveData = null;
		/// <summary>
		/// Gets the managed move data
		/// </summary>
        public IMoveData MoveData
        {
		    get { return _moveData; }
		}

		/// <summary>
		/// The XML that holds the move configuration.
		/// </summary>
        private XmlDocument _moveDoc = null;

		/// <summary>
		/// Agent used for cleaning up the move results
		/// </summary>
        private IAgent _cleanupAgent = null;

		/// <summary>
		/// Agent used for final cleanup of the results
		/// </summary>
        private IAgent _finalCleanupAgent = null;

		/// <summary>
		/// Holds the tables that have already been created based upon 
		/// their table name
		/// </summary>
        private Hashtable _tableData = new Hashtable();

		/// <summary>
		/// Initializes a new instance of the MoveMetaData class.
		/// </summary>
		/// <param name="moveData">
		/// The data associated with the move (TableName/ConnectionInfo).
		/// </param>
        public MoveMetaData( IMoveData moveData )
        {
            _moveData = moveData;
			_moveDoc = moveData.DatabaseInformation;
			// The whole move document is checked against the embedded schema before any table or
			// agent lookup, so later XPath reads can assume the schema's shape.
			bool isNodeValid = ValidateNode( _moveDoc );
			if( isNodeValid == false )
			{
				throw new ApplicationException("Invalid Move XML");
			}
		}

		/// <summary>
		/// Gets the SourceConnection information for the move.
		/// </summary>
		public IConnectionInfo SourceConnection
		{
			get{ return _moveData.Source; }
		}

		/// <summary>
		/// Gets the DestinationConnection information for the move.
		/// </summary>
		public IConnectionInfo DestinationConnection
		{
			get{ return _moveData.Destination; }
		}

		/// <summary>
		/// Gets the primary table name for the move.
		/// </summary>
		public string TableName
		{
		    get{ return _moveData.TableID; }
		}

		/// <summary>
		/// Gets the command for the move.
		/// </summary>
		public string Command
		{
			get{ return _moveData.Command; }
		}

		/// <summary>
		/// Returns the tagle data associated with the tableName
		/// argument.  If it is not found, it attempts to find 
		/// the table node in the XML and create an instance of
		/// TableMetaData.  If the XML node is not found, a null
		/// is returned.
		/// </summary>
		/// <param name="tableName">
		/// The table name to search for in the data cache or in 
		/// the Move XML.
		/// </param>
		/// <returns>TableMetaData</returns>
        public TableMetaData GetTable( string tableName )
        {
            // Results are cached by table name, so each table's XML is parsed once per move; an
            // unknown name is not cached and is searched for again on every call.
            TableMetaData tableMetaData = (TableMetaData) _tableData[tableName];
            if( tableMetaData == null )
            {
				XmlNode tableNode = FindTableNode( tableName );
				if( tableNode != null )
				{
					tableMetaData = new TableMetaData( tableNode, _moveData.SourceCommandType, _moveData.DestinationCommandType );
					// Add cannot meet a duplicate key here because the cache was just checked for
					// this name.
					_tableData.Add( tableName, tableMetaData );
				}
            }
            return tableMetaData;
        }

		/// <summary>
		/// Gets an moveAgent instance associated with the Move.
		/// </summary>
        public IAgent CleanupAgent
        {
            get
            {
                if( _cleanupAgent == null )
                {
					// The agent is created on first use; when the node is absent CreateAgent
					// returns null, so the lookup runs again on every access.
					XmlNode node = _moveDoc.SelectSingleNode( "MoveData" ).SelectSingleNode( "CleanupAgent" );
					_cleanupAgent = CreateAgent( node );
                }
                return _cleanupAgent;
            }
        }


		/// <summary>
		/// Gets an moveAgent instance associated with the final cleanup.
		/// </summary>
        public IAgent FinalCleanupAgent
        {
            get
            {
                if( _finalCleanupAgent == null )
                {
					XmlNode node = _moveDoc.SelectSingleNode( "MoveData" ).SelectSingleNode( "FinalCleanupAgent" );
					_finalCleanupAgent = CreateAgent( node );
                }
                return _finalCleanupAgent;
            }
        }


		/// <summary>
		/// Searches through all of the Move XML for the table data
		/// associated with the XML node table name attribute.  
		/// Returns a null if not found.
		/// </summary>
		/// <param name="tableName">
		/// The table name to find in the xml.
		/// </param>
		/// <returns>XmlNode</returns>
        private XmlNode FindTableNode( string tableName )
        {
			XmlNode databaseNode = _moveDoc.SelectSingleNode( "MoveData" ).SelectSingleNode( "Database" );

			XmlNode tablesNode = databaseNode.SelectSingleNode( "Tables" );
			XmlNodeList tableList = tablesNode.SelectNodes( "Table" );
			for( int i = 0; i < tableList.Count; i++ )
			{
				XmlNode tableNode = tableList.Item( i );
				// The first Table whose ID matches wins; a Table without an ID attribute throws
				// here.
				if( tableNode.Attributes["ID"].Value == tableName )
				{
					return tableNode;
				}
			}
			return null;
        }

		/// <summary>
		/// Validates an XML node against the embedded Move schema.
		/// </summary>
		/// <param name="node">The node to validate.</param>
		/// <returns>bool</returns>
		private static bool ValidateNode( XmlNode node )
		{
			// The flag is static and shared by every instance, so it is reset here and read back
			// only after the whole document has been read; validation errors are reported through
			// the event, not as exceptions.
			_isNodeValid = true;
			Assembly ass = Assembly.GetExecutingAssembly();
			String resourceName = "Sage.Business.CRE.Move.xsd";
			Stream resource = ass.GetManifestResourceStream( resourceName );

			XmlTextReader validatingReader = new XmlTextReader( resource );
			StringReader str = new StringReader( node.OuterXml );
			XmlTextReader xmlReader = new XmlTextReader( str );
			xmlReader.XmlResolver = null;

			// Mono's XmlValidatingReader applies no schema; a validating XmlReader does.
			XmlReaderSettings settings = new XmlReaderSettings();
			settings.XmlResolver = null;
			settings.ValidationType = ValidationType.Schema;
			settings.Schemas.Add(null, validatingReader);
			settings.ValidationEventHandler += new System.Xml.Schema.ValidationEventHandler(OnValidation);
			XmlReader reader = XmlReader.Create( xmlReader, settings );

			try
			{
				// Reading to the end is what drives validation; each schema violation raises
				// OnValidation, which clears the flag.
				while ( reader.Read() )
					;
			}
			catch( XmlException )
			{
				// Malformed XML, as opposed to XML that breaks the schema, surfaces as an
				// exception and skips the Close calls below.
				throw;
			}
			validatingReader.Close();
			resource.Close();
			str.Close();
			xmlReader.Close();
			reader.Close();
			return _isNodeValid;
		}

		/// <summary>
		/// Used when validation of a node fails.
		/// </summary>
		/// <param name="sender">
		/// Agent that fired the event.
		/// </param>
		/// <param name="args">
		/// Event arguments
		/// </param>
		private static void OnValidation( object sender, System.Xml.Schema.ValidationEventArgs args )
		{
			_isNodeValid = false;
		}

		/// <summary>
		/// Creates an instance of the class contained with the XML.
		/// </summary>
		/// <param name="node">
		/// Node that holds the enough information for the agent 
		/// to instantiate an instance of the class.
		/// </param>
		/// <returns>IAgent</returns>
        private IAgent CreateAgent( XmlNode node )
        {
            IAgent agent = null;

			if( node != null )
			{
				string codebase = node.Attributes["Codebase"].Value;
				string assemblyName = node.Attributes["Assembly"].Value;
				// The codebase is resolved to a folder and the assembly file name appended, e.g. a
				// codebase resolving to C:\Agents with Assembly "X.dll" gives C:\Agents\X.dll.
				string assemblyPath = string.Format( "{0}\\{1}", PathRegistrar.ResolveUrl(codebase), assemblyName );
				Assembly ass = System.Reflection.Assembly.LoadFrom( assemblyPath );
				// CreateInstance returns null when the type is not found, so the result can be
				// null even when the node exists; a type that does not implement IAgent throws on
				// the cast.
				agent = (IAgent) ass.CreateInstance( node.Attributes["Type"].Value );
			}

			return agent;
        }
    }
}
