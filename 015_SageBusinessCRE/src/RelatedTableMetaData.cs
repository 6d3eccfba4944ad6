using System;
using System.Reflection;
using System.Xml;
using Sage.AOF;
using Sage.Configuration;

namespace Sage.Business.CRE
{
	/// <summary>
	/// RelatedTableMetaData class holds the meta data associated with a RelatedTable.
	/// </summary>
	internal class RelatedTableMetaData
	{
		/// <summary>
		/// Holds the name of the RelatedTable.
		/// </summary>
		private string _tableName = string.Empty;
		/// <summary>
		/// XMLNode that holds the XML based upon the index used in
		/// building this RelatedTableMetaData.
		/// </summary>
		private XmlNode _tableCommandNode = null;
		/// <summary>
		/// XMLNode that holds the XML based upon the index used in
		/// building this RelatedTableMetaData.
		/// </summary>
		private XmlNode _tableCommandAgentNode = null;
		/// <summary>
		/// Parameters used to execute the command.
		/// </summary>
		private WorkingSet _parameters = null;
		/// <summary>
		/// Holds a reference to the agent used by a command.
		/// </summary>
		private IAgent _commandAgent = null;

		/// <summary>
		/// Initializes an instance of the RelatedTableMetaData
		/// class.
		/// </summary>
		/// <param name="table">
		/// XML containing the table data.
		/// </param>
		/// <param name="sourceCommandType">
		/// The type of the command for the source table.
		/// </param>
		public RelatedTableMetaData( XmlNode table, string sourceCommandType )
		{
			// Command and CommandAgent nodes are picked by the source command type only, so a
			// related table with no node for that type leaves them null.
			_tableName = table.Attributes["ID"].Value; 
			// Get the command node for this RelatedTable by the sourceCommandType
			// (e.g. DBCommand, WebCommand, etc.)
			_tableCommandNode = table.SelectSingleNode( string.Format( "Command[@Type='{0}']", sourceCommandType ));
			_tableCommandAgentNode = table.SelectSingleNode( string.Format( "CommandAgent[@CommandType='{0}']", sourceCommandType ));
		}

		/// <summary>
		/// Gets the table name of this table.
		/// </summary>
		public string TableName
		{
			get
			{
				return _tableName;
			}
		}

		/// <summary>
		/// Gets the group this table belongs to.
		/// </summary>
		public string CommandGroup
		{
			// Throws when the related table has no Command for the source command type or the
			// attribute is missing.
			get{ return _tableCommandNode.Attributes["CommandGroup"].Value; }
		}
		/// <summary>
		/// Gets the specified command name to use for this command.
		/// </summary>
		public string CommandName
		{
			get{ return _tableCommandNode.Attributes["CommandName"].Value; }
		}
		/// <summary>
		/// Gets the specified command agent to use for this command.
		/// </summary>
		public IAgent CommandAgent
		{
			get
			{
				if( _commandAgent == null )
				{
					// With no CommandAgent node this returns null and is retried on each access;
					// check UseCommandAgent first.
					_commandAgent = TableMetaData.CreateAgent( _tableCommandAgentNode );
				}
				return _commandAgent;
			}
		}
		/// <summary>
		/// Builds a WorkingSet and returns its reference.  The
		/// WorkingSet is contains all of the parameters associated
		/// with the specified command.
		/// </summary>
		public WorkingSet Parameters( System.Data.DataRow parentRow )
		{
			// Callers must check ContainsParameters first; a command with no Parameter children
			// throws rather than returning an empty set.
			if( ContainsParameters() == false )
			{
				throw new ApplicationException( "No parameters exist." );
			}
			// The set is built only on the first call, so values come from the first parentRow
			// passed; later calls with a different row get those same values.
			if( _parameters == null )
			{
				_parameters = new WorkingSet();

				XmlNodeList parameterTags = _tableCommandNode.SelectNodes( "Parameter" );

				for( int i = 0; i < parameterTags.Count; i++ )
				{
					XmlNode parameter = parameterTags.Item(i);

					// The common data is used as the argument value to the command.
					object value = parentRow[parameter.Attributes["ParentColumn"].Value];

					_parameters.AddValue( parameter.Attributes["Name"].Value, value );
				}
			}
			return _parameters;
		}
		/// <summary>
		/// Returns a flag on whether or not the command contains paramters.
		/// </summary>
		/// <returns>bool</returns>
		public bool ContainsParameters()
		{
			// Get the parameter nodes of the command node.
			XmlNodeList parameterNodes = _tableCommandNode.SelectNodes( "Parameter" );
			// Throws when the related table has no Command for the source command type, since the
			// node is null.
			if( parameterNodes != null && parameterNodes.Count > 0 )
			{
				return( true );
			}
			return( false );
		}
		/// <summary>
		/// Returns whether or not a command agent is specified for this
		/// RelatedTable and the source command type that is running.
		/// </summary>
		/// <returns>Method returns true if command agent is specified,
		///          false if not.</returns>
		public bool UseCommandAgent()
		{
			// True only when a CommandAgent with a matching CommandType exists for the source
			// command type.
			return _tableCommandAgentNode != null;
		}
	}

	/// <summary>
	/// TableMetaData class holds the meta data associated with a table.
	/// </summary>
    internal class TableMetaData
	{
		/// <summary>
		/// XML node associated with this table
		/// </summary>
        private XmlNode _tableNode = null;
		/// <summary>
		/// Holds the agent used to validate the data.
		/// </summary>
        private IAgent _validator = null;
		/// <summary>
		/// Holds the agents used to transform the entire datarow.
		/// </summary>
        private IAgent _transformer = null;
		/// <summary>
		/// Holds the agent used to create the description associated
		/// with the data row.
		/// </summary>
		private IAgent _descriptor = null;
		/// <summary>
		/// Holds the command node for the destination command type.
		/// </summary>
		private XmlNode _destinationCommandNode = null;
		/// <summary>
		/// Holds the command node for the source command type.
		/// </summary>
		private XmlNode _sourceCommandNode = null;
		/// <summary>
		/// The source command type for this 
		/// TableMetaData instance.
		/// </summary>
		private string _sourceCommandType = string.Empty;

		/// <summary>
		/// Type of command to return when calling any of the
		/// command meta data arguments.
		/// </summary>
		public enum CommandType
		{
			/// <summary>
			/// Return the command information associated with the
			/// source command types (e.g. DBCommand, WebCommand, etc.)
			/// </summary>
			Source = 0,

			/// <summary>
			/// Return the command information associated with the
			/// destination command types (e.g. DBCommand, WebCommand, etc.)
			/// </summary>
			Destination,
		}

		/// <summary>
		/// Initializes a new instance of the TableMetaData class.
		/// </summary>
		/// <param name="tableNode">
		/// XML node associated with this table.
		/// </param>
		/// <param name="sourceCommandType">
		/// The type of the source command used to get data
		/// from the source connection
		/// </param>
		/// <param name="destinationCommandType">
		/// The type of the destination command used to add/update
		/// data on the destination connection.
		/// </param>
	    public TableMetaData( XmlNode tableNode, string sourceCommandType, string destinationCommandType )
	    {
			_tableNode = tableNode;
			_sourceCommandType = sourceCommandType;
			// Get the command node for the destination connection
			// information.  This will be a command type (e.g. DBCommand or
			// WebCommand)
			this._destinationCommandNode = tableNode.SelectSingleNode(
				string.Format("Commands/Command[@Type='{0}']",
				destinationCommandType ) );
			// Both nodes are looked up under Commands by Type and either may be null when the
			// table defines no command for that type; CommandGroup and CommandName then throw.
			this._sourceCommandNode = tableNode.SelectSingleNode(
				string.Format("Commands/Command[@Type='{0}']",
				sourceCommandType ) );
		}

		/// <summary>
		/// Gets the table name
		/// </summary>
		public string TableName
		{
			get
			{
				return _tableNode.Attributes["ID"].Value;
			}
		}

		/// <summary>
		/// Gets a string array that holds the column names associated
		/// with the primary key ( 1 or many keys ).
		/// </summary>
		/// <returns>
		/// string array of primary key column names.
		/// </returns> 
		public string[] PrimaryKeyColumns
		{
			get
			{
				// Throws when the table has no PrimaryKey node; the column order follows the XML
				// and is the order used for key lookups.
				XmlNodeList columns = _tableNode.SelectSingleNode("PrimaryKey").SelectNodes("Column");
				string[] rvalue = new string[columns.Count];
				for( int i = 0; i < columns.Count; i++ )
				{
					rvalue[i] = columns[i].Attributes["Name"].Value;
				}
				return rvalue;
			}
		}

		/// <summary>
		/// Gets the moveAgent used to validate the source connection
		/// data contained within a datatable.
		/// </summary>
		public IAgent Validator
		{
			 get
			 {
				if( _validator == null )
				{
					XmlNode validateAgentNode = _tableNode.SelectSingleNode("ValidateAgent");
					_validator = CreateAgent( validateAgentNode );
				}
				return _validator;
			 }
		}

		/// <summary>
		/// Gets the moveAgent used to transform the source connection.
		/// </summary>
		public IAgent Transformer
		{
			 get
			 {
				if( _transformer == null )
				{
					XmlNode transformAgentNode = _tableNode.SelectSingleNode("TransformAgent");
					_transformer = CreateAgent( transformAgentNode );
				}
				return _transformer;
			 }
		}

		/// <summary>
		/// Gets the agent used to describe a record (e.g. Invoice 101).
		/// </summary>
		public IAgent Descriptor
		{
			get
			{
				if( _descriptor == null )
				{
					// Created on first use; a missing DescriptionAgent node yields null and the
					// lookup repeats on each access.
					XmlNode descriptionAgentNode = _tableNode.SelectSingleNode("DescriptionAgent");
					_descriptor = CreateAgent( descriptionAgentNode );
				}
				return _descriptor;
			}
		}

		/// <summary>
		/// Gets the group a specific command type is contained in.
		/// </summary>
		/// <param name="type">
		/// Type of command (e.g. Source = DBCommand, Destination = WebCommand, etc.)
		/// </param>
		public string CommandGroup( CommandType type )
		{
			// Any value other than Source, including values outside the enum, selects the
			// destination command.
			if( ( type == CommandType.Source ))
			{
				return( this._sourceCommandNode.Attributes["CommandGroup"].Value );
			}
			else
			{
				return( this._destinationCommandNode.Attributes["CommandGroup"].Value );
			}
		}
		/// <summary>
		/// Gets the command name of specific command type.
		/// </summary>
		/// <param name="type">
		/// Type of command (e.g. Source = DBCommand, Destination = WebCommand, etc.)
		/// </param>
		public string CommandName( CommandType type )
		{
			if( ( type == CommandType.Source ))
			{
				return( this._sourceCommandNode.Attributes["CommandName"].Value );
			}
			else
			{
				return( this._destinationCommandNode.Attributes["CommandName"].Value );
			}
		}

		/// <summary>
		/// Returns the number of related tables.
		/// </summary>
		/// <returns>int</returns>
		public int NumberOfRelatedTables()
		{
			XmlNode relatedTablesNode = _tableNode.SelectSingleNode( "RelatedTables" );
			if( relatedTablesNode != null )
			{
				XmlNodeList tableList = relatedTablesNode.SelectNodes("RelatedTable");
				if( tableList != null )
				{
					return tableList.Count;
				}
			}
			return 0;
		}

		/// <summary>
		/// Returns the related table based upon the index.
		/// </summary>
		/// <param name="index">
		/// The index value of the related table.
		/// </param>
		/// <returns>RelatedTableMetaData</returns>
		public RelatedTableMetaData GetRelatedTable( int index )
		{
			XmlNode relatedTablesNode = _tableNode.SelectSingleNode( "RelatedTables" );
			if( relatedTablesNode != null )
			{
				XmlNodeList tableList = relatedTablesNode.SelectNodes("RelatedTable");
				// Only the upper bound is checked; a negative index is passed on to the node list.
				if( index >= tableList.Count )
				{
					throw new ApplicationException( "Invalid Index");
				}
				// A new instance is built on every call, so its cached agent and parameters are
				// not shared between calls.
				return new RelatedTableMetaData( tableList.Item(index), _sourceCommandType );
			}
			// Null means the table has no RelatedTables node, which NumberOfRelatedTables reports
			// as zero.
			return null;
		}

		/// <summary>
		/// Creates an instance of a moveAgent based upon the XML node
		/// that is passed in.
		/// </summary>
		/// <param name="node">
		/// Node that contains information on the moveAgent instance
		/// to create.
		/// </param>
		/// <returns>IAgent</returns>
        public static IAgent CreateAgent( XmlNode node )
        {
            IAgent agent = null;

			if( node != null )
			{
				string codebase = node.Attributes["Codebase"].Value;
				string assemblyName = node.Attributes["Assembly"].Value;
				string assemblyPath = string.Format( "{0}\\{1}", 
					PathRegistrar.ResolveUrl( codebase ), assemblyName );
				// The assembly is loaded from the resolved codebase folder; a missing file throws
				// here.
				Assembly assembly = System.Reflection.Assembly.LoadFrom( assemblyPath );
				string type = node.Attributes["Type"].Value;
				agent = (IAgent) assembly.CreateInstance( type );
			}

			return agent;
        }
    }
}
