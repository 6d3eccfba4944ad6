/*
 * Reads an XmlNode from the working set under XmlNodeName and finds its UpdateRows and InsertRows
 * children. For each one it turns the GetCommand and UpdateCommand elements into a Hashtable of
 * parameters and runs a SharedBusinessCommands entity command. The XmlNodesProcessed strings those
 * commands return are joined inside a NodesProcessed element and stored in the working set as
 * XmlNodesProcessed. Every update node is handled before any insert node. TrialRun adds a
 * _TrialRun suffix to both command names, and a missing node throws only when RequireXmlNode is
 * true.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Collections;
using System.Collections.Specialized;
using System.IO;
using System.Xml;
using Sage.Data.AOF;
using Sage.AOF;
using Sage.Diagnostics;
using Sage.Business.AOF;

namespace Sage.Business.Shared
{
	[Description("Takes an XML node that contains UpdateRows and InsertRows nodes and processes the record inserts and updates")]
	[CategoryAttribute("Business")]
	public class XmlDataUpdatesAgent : Agent
	{
		private bool _bRequireNode = true;
		private bool _bTrialRun = false;
		private string _xmlNodeName = "XmlDataUpdatesNode";

		public XmlDataUpdatesAgent()
		{

		}

		protected override void OnActivate()
		{
			// XmlNodeName is the working-set key for the input node, so it must not be empty.
			ArgumentValidator.ValidateNonEmptyString(this.XmlNodeName,"XmlNodeName",this.GetType().Name) ;
			if( this.workingSet.Contains(this.XmlNodeName) )
			{
				// The XML is written into a StringWriter so the finished text can be stored in the
				// working set as a plain string.
				StringWriter rawNodesProcessed = new StringWriter() ;
				XmlTextWriter nodesProcessed = new XmlTextWriter( rawNodesProcessed ) ;

				nodesProcessed.WriteStartElement( "NodesProcessed" ) ;
				XmlNode workingNode = (XmlNode)this.workingSet.GetValue(this.XmlNodeName) ;

				// First process any UpdateNodes
				nodesProcessed.WriteRaw( ProcessUpdateNodes( workingNode ) ) ;
				// Each returned fragment is added with WriteRaw, so it is inserted as markup and
				// not escaped.
				nodesProcessed.WriteRaw( ProcessInsertNodes( workingNode ) ) ;

				nodesProcessed.WriteEndElement() ;
				// The writer is flushed and closed before the StringWriter is read, so the closing
				// NodesProcessed tag is part of the stored text.
				nodesProcessed.Flush() ;
				nodesProcessed.Close() ;
				this.workingSet.SetValue( "XmlNodesProcessed", rawNodesProcessed.ToString() ) ;
			}
			else if( this.RequireXmlNode )
			{
				// When RequireXmlNode is false and the node is absent, the agent does nothing and
				// leaves XmlNodesProcessed unset.
				throw new ArgumentNullException( XmlNodeName, string.Format( "The working set does not contain the value {0}", XmlNodeName ) ) ;
			}
		}


		/// <summary>
		/// Copies one command element into inputParams under keys that start with wsValuePrefix.
		/// For example, prefix GetDataForXmlUpdate with Service="S" adds
		/// GetDataForXmlUpdate_Service = "S". Hashtable.Add throws on a duplicate key.
		/// </summary>
		private static void ParseCommand( XmlNode commandNode, Hashtable inputParams, string wsValuePrefix)
		{
			string service_key = wsValuePrefix + "_Service";
			XmlAttribute service_val = commandNode.Attributes["Service"];
			if (service_val != null)
			{
				inputParams.Add(service_key,service_val.Value);
			}
			else
			{
				throw new XmlException(string.Format("The {0} node is missing the required Service attribute.", commandNode.Name));
			}

			string command_key = wsValuePrefix + "_Command";
			XmlAttribute command_val = commandNode.Attributes["Command"];
			if (command_val != null)
			{
				inputParams.Add(command_key,command_val.Value);
			}
			else
			{
				throw new XmlException(string.Format("The {0} node is missing the required Command attribute.", commandNode.Name));
			}
			

			// The ".//" path matches InputParam elements at any depth under the command, not just
			// its direct children.
			XmlNodeList commandParams = commandNode.SelectNodes(".//InputParam") ;

			StringCollection inputParamNames = new StringCollection() ;

			foreach( XmlNode inputParam in commandParams )
			{
				// Every InputParam name goes into the name list, but only a non-empty Value is
				// added, under the bare Name with no prefix. The Get and Update commands share one
				// table, so the same Name in both makes Add throw.
				inputParamNames.Add( inputParam.Attributes[ "Name" ].Value ) ;
				XmlAttribute valueAttrib = inputParam.Attributes[ "Value" ] ;
				if( valueAttrib != null )
				{
					if( valueAttrib.Value.Length > 0 )
					{
						inputParams.Add( inputParam.Attributes[ "Name" ].Value, valueAttrib.Value ) ;
					}
				}
			}

			// The name arrays are added only when the command has at least one parameter, so with
			// none the key is missing rather than empty.
			if( inputParamNames.Count > 0 )
			{
				string[] inputParamNameValues = new String[ 	inputParamNames.Count ] ;
				inputParamNames.CopyTo( inputParamNameValues, 0 ) ;
				inputParams.Add( wsValuePrefix+"_InputParams", inputParamNameValues ) ;
			}

			XmlNodeList returnParams = commandNode.SelectNodes(".//ReturnParam") ;
			StringCollection returnParamNames = new StringCollection() ;

			foreach( XmlNode returnParam in returnParams )
			{
				returnParamNames.Add( returnParam.Attributes[ "Name" ].Value ) ;
			}

			if( returnParamNames.Count > 0 )
			{
				string[] returnParamNameValues = new String[ returnParamNames.Count ] ;
				returnParamNames.CopyTo( returnParamNameValues, 0 ) ;
				inputParams.Add( wsValuePrefix+"_ReturnParams", returnParamNameValues ) ;
			}
		}

		private string ProcessUpdateNodes( XmlNode parentNode )
		{
			string nodesProcessed = "" ;
			XmlNodeList updateNodes = null ;
			// First check to see if this node is a document node, then it needs the name token, otherwise it just needs /
			if( parentNode is XmlDocument )
			{
				// For a document, the path must begin with the root element's name. MoveToContent
				// puts the reader on that element, so a root of Batch gives "Batch/UpdateRows".
				XmlNodeReader nodeReader = new XmlNodeReader( parentNode ) ;
				nodeReader.MoveToContent() ;
				updateNodes = parentNode.SelectNodes(  string.Format( "{0}/UpdateRows", nodeReader.Name ) ) ;
			}
			else
			{
				updateNodes = parentNode.SelectNodes( "./UpdateRows" ) ;
			}

			// Each UpdateRows node gets its own table and service call. A missing GetCommand or
			// UpdateCommand throws after the calls for earlier nodes have already run.
			foreach( XmlNode updateNode in updateNodes )
			{
				Hashtable inputParams = new Hashtable() ;
				inputParams.Add( "UpdateRowsNode", updateNode ) ;

				XmlNode getCommand = updateNode.SelectSingleNode( "./GetCommand" ) ;
				if( getCommand != null )
				{
					ParseCommand( getCommand, inputParams, "GetDataForXmlUpdate" );
				}
				else
				{
					throw new XmlException( "The UpdateRows node is missing the required GetCommand" ) ;
				}
				
				XmlNode updateCommand = updateNode.SelectSingleNode( "./UpdateCommand" ) ;
				if( updateCommand != null )
				{
					ParseCommand( updateCommand, inputParams, "UpdateDataForXmlUpdate" );
				}
				else
				{
					throw new XmlException( "The UpdateRows node is missing the required UpdateCommand" ) ;
				}

				EntityService service = new EntityService( EntityService.GetDefaultConnection( this.workingSet ) );
				// Only XmlNodesProcessed is requested back, and a result without it adds nothing
				// to the output.
				Hashtable serviceResult = service.ExecuteAndReturn( "SharedBusinessCommands:UpdateRowsFromXml" + this.CommandSuffix, inputParams, new string[] { "XmlNodesProcessed" } );
				if( serviceResult.Contains( "XmlNodesProcessed" ) )
				{
					nodesProcessed += ( string ) serviceResult[ "XmlNodesProcessed" ];
				}
			}

			return nodesProcessed ;
		}


		/// <summary>
		/// Works the same way as ProcessUpdateNodes but uses the InsertRowsNode key, the Insert
		/// prefixes and the InsertRowsFromXml command.
		/// </summary>
		private string ProcessInsertNodes( XmlNode parentNode )
		{
			string nodesProcessed = "" ;
			XmlNodeList insertNodes = null ;
			// First check to see if this node is a document node, then it needs the name token, otherwise it just needs /
			if( parentNode is XmlDocument )
			{
				XmlNodeReader nodeReader = new XmlNodeReader( parentNode ) ;
				nodeReader.MoveToContent() ;
				insertNodes = parentNode.SelectNodes(  string.Format( "{0}/InsertRows", nodeReader.Name ) ) ;
			}
			else
			{
				insertNodes = parentNode.SelectNodes( "./InsertRows" ) ;
			}

			foreach( XmlNode insertNode in insertNodes )
			{
				Hashtable inputParams = new Hashtable() ;
				inputParams.Add( "InsertRowsNode", insertNode ) ;

				XmlNode getCommand = insertNode.SelectSingleNode( "./GetCommand" ) ;
				if( getCommand != null )
				{
					ParseCommand( getCommand, inputParams, "GetDataForXmlInsert" ) ;
				}
				else
				{
					throw new XmlException( "The InsertRows node is missing the required GetCommand element" ) ;
				}
				
				XmlNode updateCommand = insertNode.SelectSingleNode( "./UpdateCommand" ) ;
				if( updateCommand != null )
				{
					ParseCommand( updateCommand, inputParams, "UpdateDataForXmlInsert" ) ;
				}
				else
				{
					throw new XmlException( "The InsertRows node is missing the required UpdateCommand element" ) ;
				}

				EntityService service = new EntityService( EntityService.GetDefaultConnection( this.workingSet ) );
				Hashtable serviceResult = service.ExecuteAndReturn( "SharedBusinessCommands:InsertRowsFromXml" + this.CommandSuffix, inputParams, new string[] { "XmlNodesProcessed" } );
				if( serviceResult.Contains( "XmlNodesProcessed" ) )
				{
					nodesProcessed += ( string ) serviceResult[ "XmlNodesProcessed" ];
				}
			}

			return nodesProcessed ;
		}

		#region Properties 
		/// <summary>
		/// With TrialRun set, the update command becomes
		/// SharedBusinessCommands:UpdateRowsFromXml_TrialRun; otherwise the suffix is empty.
		/// </summary>
		private string CommandSuffix
		{
			get
			{
				string nameSuffix = ""  ;
				if( this.TrialRun )
				{
					nameSuffix = "_TrialRun" ;
				}
				return nameSuffix ;
			}
		}

		[Description( "The name of a WorkingSet value that contains an XmlNode to use for the update" ) ]
		public string XmlNodeName
		{
			get
			{
				return _xmlNodeName ;
			}
			set
			{
				_xmlNodeName = value ;
			}
		}

		[Description("Indicates if the specified node name is required to be in the working set")]
		public bool RequireXmlNode
		{
			get
			{
				return this._bRequireNode;
			}
			set
			{
				this._bRequireNode = value ;
			}
		}

		[Description("Set this agent to trial run mode where no database updates should be performed")]
		public bool TrialRun
		{
			get
			{
				return this._bTrialRun;
			}
			set
			{
				this._bTrialRun = value;
			}
		}
		#endregion
	}
}
