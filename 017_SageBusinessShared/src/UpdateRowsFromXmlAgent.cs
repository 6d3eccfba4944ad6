using System;
using System.Data;
using System.ComponentModel;
using Sage.Business.AOF;
using Sage.Diagnostics;
using Sage.AOF;
using System.Xml;

namespace Sage.Business.Shared
{
	/// <summary>
	/// A generic XML agent to perform updates requested through xml.  This allows processors to send
	/// internal updates that don't exist as part of the routine CRUD operations.
	/// </summary>
	[Description("Updates database rows based on an UpdateRows xml node"), Category("Business")]
	public class UpdateRowsFromXmlAgent : XmlUpdatesBaseAgent
	{
		private string _xmlNodeName = "UpdateRowsNode";

		/// <summary>
		/// Constructor
		/// </summary>
		public UpdateRowsFromXmlAgent()
		{
		}

		#region Helper Methods

		/// <summary>
		/// Custom logic processing provided by the subclass.  Which in this case is just updating rows from the node.
		/// </summary>
		/// <param name="node"></param>
		/// <param name="dt"></param>
		protected override void UpdateFromNode(XmlNode node, DataTable dt)
		{
			string select = "";
			// Without a Select attribute, every row in the table is updated.
			XmlAttribute selectAttribute = node.Attributes["Select"];
			if (selectAttribute != null)
			{
				select = selectAttribute.Value;
			}
			UpdateRows(GetRowsForUpdate(dt, select), node);
		}
		
		/// <summary>
		/// For each row provided update the column to the specified value in the node 
		/// (assumed it's the ChildNodes name and inner text)
		/// </summary>
		/// <param name="rows"></param>
		/// <param name="node"></param>
		private static void UpdateRows(DataRow[] rows, XmlNode node)
		{
			foreach (DataRow row in rows)
			{
				foreach (XmlNode child in node.ChildNodes)
				{
					if (row.Table.Columns.Contains(child.Name))
					{
						try
						{
							// The value is assigned as text. A value the column rejects with an
							// ArgumentException is skipped, and the other columns are still
							// applied.
							row[child.Name] = child.InnerText;
						} 
						catch (ArgumentException)
						{
							
						}
					}
				}
			}
		}

		/// <summary>
		/// Returns an array of DataRows to update either a) when some are provided 
		/// as a selection or b) when none are required to provide an update that works against all rows
		/// </summary>
		/// <param name="dt"></param>
		/// <param name="select"></param>
		/// <returns></returns>
		private static DataRow[] GetRowsForUpdate(DataTable dt, string select)
		{
			DataRow[] rows = null;

			if (select.Length > 0)
			{
				// The text is a DataTable.Select filter expression, such as "Id = 5", and invalid
				// syntax throws.
				rows = dt.Select(select);
			}
			else
			{
				// The rows are copied into an array so that the same update loop serves both
				// cases.
				rows = new DataRow[dt.Rows.Count];
				dt.Rows.CopyTo(rows, 0);
			}

			return rows;
		}

		#endregion

		#region Properties

		/// <summary>
		/// The name of the working set key that contains the name of the XmlNode to use for updates
		/// </summary>
		[Description("The name of a WorkingSet value that contains an XmlNode to use for the update")]
		public override String XmlNodeName
		{
			get { return this._xmlNodeName; }
			set { this._xmlNodeName = value; }
		}

		/// <summary>
		/// An implementation of the respective abstract property signifying
		/// a string used to find update nodes.
		/// </summary>
		protected override string NodeType
		{
			get
			{
				return "UpdateRow";
			}
		}

		/// <summary>
		/// An implementation of the respective abstract property signifying
		/// a string used to find conditional update nodes.
		/// </summary>
		protected override string ConditionalNodeType
		{
			get
			{
				return "ConditionalUpdateRow";
			}
		}

		#endregion
	}
}
