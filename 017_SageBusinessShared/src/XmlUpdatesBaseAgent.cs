using System;
using System.Text;
using System.Collections;
using System.Data;
using System.ComponentModel;
using System.Threading;
using Sage.Business.AOF;
using Sage.Diagnostics;
using Sage.AOF;
using System.Xml;

namespace Sage.Business.Shared
{
	/// <summary>
	/// An agent that performs common XML processing for both "Insert" and "Update" agents
	/// </summary>
	public abstract class XmlUpdatesBaseAgent : Agent
	{
		/// <summary>
		///  Field name under which the columns processed are returned in the working set on success
		/// </summary>
		public const string XmlNodesProcessedReturnString = "XmlNodesProcessed";

		private bool _bTrialRun = false;

		/// <summary>
		/// Constructor
		/// </summary>
		public XmlUpdatesBaseAgent()
		{
		}

		/// <summary>
		/// Custom logic processing provided for by the subclass
		/// </summary>
		/// <param name="node"></param>
		/// <param name="dt"></param>
		protected abstract void UpdateFromNode(XmlNode node, DataTable dt);

		/// <summary>
		/// The name of the working set key that contains the name of the XmlNode
		/// </summary>
		[Description("The name of a WorkingSet value that contains an XmlNode to use for the update")]
		public abstract String XmlNodeName
		{
			get;
			set;
		}

		/// <summary>
		/// An abstract property that the subclass implement to provide the type of nodes (e.g. UpdateRow)
		/// to look for to perform its processing against.
		/// </summary>
		protected abstract string NodeType
		{
			get;
		}

		/// <summary>
		/// An abstract property that the subclass implement to provide the type of conditional nodes (e.g. ConditionalUpdateRow)
		/// to look for to perform its processing against.
		/// </summary>
		protected abstract string ConditionalNodeType
		{
			get;
		}

		/// <summary>
		/// Property derived from the TSID that should  be executed.  	This agent can be run in trial run mode where no updates are
		/// made to the database.
		/// </summary>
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

		/// <summary>
		/// Most behavior (besides field setting) is activated in this method.
		/// </summary>
		protected override void OnActivate()
		{
			Sage.Diagnostics.ArgumentValidator.ValidateNonEmptyString(this.XmlNodeName, "XmlNodeName", this.GetType().Name);
			// The node is read from the working set under the name held in XmlNodeName, and must
			// be an XmlNode.
			XmlNode updateRowsNode = (XmlNode)workingSet.GetValue(this.XmlNodeName);

			StringBuilder stringBuilder = new StringBuilder();

			//why is it a datatable when we really just need a set of rows (this is because you cannot update the dataset through a dataview unless it is based on a table)
			DataTable dt = null;
			// In trial run mode no table is fetched, so dt stays null and UpdateFromNode must
			// never be called with it.
			if (this.TrialRun == false)
			{
				dt = GetDataTable(updateRowsNode);
			}

			//InsertRow and UpdateRow are the shared UnConditional Node names
			//ConditionalInsertRow and ConditionalUpdateRow are the shared Conditional Node Names
			XmlNodeList normalUpdateRows = updateRowsNode.SelectNodes(
				String.Format(@"./{0}", this.NodeType));
			foreach (XmlNode node in normalUpdateRows)
			{
				//CultureCheck will return a boolean that represents whether the active 
				//culture is equal to the culture specified in the culture attribute of the node
				//if the culture attribute is not provided for the node then CultureCheck will return true.
				if (CultureCheck(node))
				{
					if (this.TrialRun == false)
					{
						UpdateFromNode(node, dt);
					}
					// The XML of each matching node is recorded even in trial run mode, so callers
					// can see what would have been applied.
					stringBuilder.Append(node.OuterXml);
				}
			}

			// Unconditional nodes are all applied before any conditional node is evaluated.
			XmlNodeList conditionalUpdateRows = updateRowsNode.SelectNodes(
				String.Format(@"./{0}", this.ConditionalNodeType));
			foreach (XmlNode conditionalNode in conditionalUpdateRows)
			{
				//MeetsConditions calls the service named by the node and compares its result with the success value
				//CultureCheck will return a boolean that represents whether the active 
				//culture is equal to the culture specified in the culture attribute of the node
				//if the culture attribute is not provided for the node then CultureCheck will return true.
				if (MeetsConditions(conditionalNode) && CultureCheck(conditionalNode))
				{
					if (this.TrialRun == false)
					{
						UpdateFromNode(conditionalNode, dt);
					}
					stringBuilder.Append(conditionalNode.OuterXml);
				}
			}
			// Nodes are concatenated with no wrapper, and the result is an empty string if no node
			// matched.
			workingSet.SetValue(XmlNodesProcessedReturnString, stringBuilder.ToString());
		}

		/// <summary>
		/// Check the cultural attribute, if the attribute is missing we assume it applies to all cultures.
		/// if the attribute for the node and the culture don't match the node is skipped
		/// </summary>
		/// <param name="node">A node in an xml string to insert or update</param>
		/// <returns>True if cultures match or node has no cultural attribute</returns>
		private static bool CultureCheck(XmlNode node)
		{
			// The match is an exact, case-sensitive comparison with the culture name, such as
			// "en-US".
			return (node.Attributes["Culture"] == null ||
				Thread.CurrentThread.CurrentCulture.Name == node.Attributes["Culture"].InnerText);
		}

		private bool MeetsConditions(XmlNode conditionalNode)
		{
			bool conditionsMet = false;
			XmlNodeReader nodeReader = new XmlNodeReader(conditionalNode);
			nodeReader.MoveToContent();

			//determine if we execute locally
			if (nodeReader["Command"] != null && nodeReader["Command"].Length > 0 &&
				nodeReader["Service"] != null && nodeReader["Service"].Length > 0 &&
				nodeReader["ReturnParam"] != null && nodeReader["ReturnParam"].Length > 0 &&
				nodeReader["SuccessValue"] != null && nodeReader["SuccessValue"].Length > 0)
			{
				EntityService entityService = new EntityService(
					EntityService.GetDefaultConnection(workingSet));
				string commandName = String.Format(@"{0}:{1}", nodeReader["Service"], nodeReader["Command"]);
				string[] returnParamsNames = {nodeReader["ReturnParam"]};
				Hashtable returnParams =  entityService.ExecuteAndReturn(commandName, returnParamsNames);
				object resultFromService = returnParams[nodeReader["ReturnParam"]];
				if (resultFromService != null)
				{
					try
					{
						// The success text is converted to the runtime type of the result, so "1"
						// is compared as 1 with an integer result.
						object successValue = Convert.ChangeType(nodeReader["SuccessValue"], resultFromService.GetType());
						if (successValue != null && successValue.Equals(resultFromService))
						{
							conditionsMet = true;
						}
					}
					catch (InvalidCastException)
					{
						string successValueAsString = nodeReader["SuccessValue"];
						if (resultFromService.ToString() == successValueAsString)
						{
							conditionsMet = true;
						}
					}
				}
			}
			else
			{
				throw new XmlException("Missing one of the required parameters to process the ConditionalUpdateRow node");
			}
			return conditionsMet;
		}
		
		/// <summary>
		/// Retrieves the referenced object instance from the working set identified by the dataset name 
		/// specified in the xml node, and the specified datatable name in that data set
		/// </summary>
		/// <param name="updateRowsNode"></param>
		/// <returns></returns>
		private DataTable GetDataTable(XmlNode updateRowsNode)
		{
			string variableDataSetName = "";
			string variableDataTableName = "";
			XmlAttribute dataSetAttribute = updateRowsNode.Attributes["DataSetName"];
			
			if (dataSetAttribute != null)
			{
				variableDataSetName = dataSetAttribute.Value;
			}

			
			XmlAttribute dataTableAttribute = updateRowsNode.Attributes["DataTableName"];
			if (dataTableAttribute != null)
			{
				variableDataTableName = dataTableAttribute.Value;
			}

			// At least one of the attributes must be given. With DataSetName only, the first table
			// of the set is used.
			if (variableDataSetName.Length == 0 && variableDataTableName.Length == 0)
			{
				throw new ArgumentException("The node does not contain a DataSetName or DataTableName.");
			}

			DataTable dt = null;
			if (variableDataSetName.Length > 0)
			{
				DataSet ds = (DataSet)workingSet.GetValue(variableDataSetName);
				if (variableDataTableName.Length > 0)
				{
					// If the named table is absent from the set, this yields null.
					dt = ds.Tables[variableDataTableName];
				}
				else
				{
					dt = ds.Tables[0];
				}
			}
			else
			{
				// the dataset was not provided so assume the DataTableName is the working set name
				dt = (DataTable)workingSet.GetValue(variableDataTableName);
			}

			return dt;
		}
	}
}
