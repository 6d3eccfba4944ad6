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
	[Description("Inserts database rows based on an InsertRows xml node"), Category("Business")]
	public class InsertRowsFromXmlAgent : XmlUpdatesBaseAgent
	{
		private string _xmlNodeName = "InsertRowsNode";

		/// <summary>
		/// Constructor
		/// </summary>
		public InsertRowsFromXmlAgent()
		{
		}

		#region Helper Methods

		/// <summary>
		/// An implementation of the base class' abstract method.  Inserts a new row into a data table.
		/// </summary>
		/// <param name="node">Contains the fields to be inserted as elements</param>
		/// <param name="dt">a <see cref="DataTable"/></param>
		protected override void UpdateFromNode(XmlNode node, DataTable dt)
		{
			InsertRow(dt, node);
		}

		private static void InsertRow(DataTable table, XmlNode node)
		{
			// NewRow applies column defaults, and child elements that match no column are ignored.
			DataRow newRow = table.NewRow();

			foreach (XmlNode child in node.ChildNodes)
			{
				if (newRow.Table.Columns.Contains(child.Name))
				{
					try
					{
						// The value is assigned as text, so the column type must accept a string
						// conversion.
						newRow[child.Name] = child.InnerText;
					} 
					catch (ArgumentException ex)
					{
						// An empty element leaves the column's default value.
						if (child.InnerText.Length != 0)
							throw new ArgumentException(string.Format("The value for column '{0}' could not be converted to {1}.", child.Name, table.Columns[child.Name].DataType), ex);
						
					}
				}
			}
			// The row is added even if none of its fields were set.
			table.Rows.Add(newRow);
		}

		#endregion

		#region Properties

		/// <summary>
		/// The name of the working set key that contains the name of the XmlNode to use for inserts
		/// </summary>
		[Description("The name of a WorkingSet value that contains an XmlNode to use for the insert")]
		public override String XmlNodeName
		{
			get { return this._xmlNodeName; }
			set { this._xmlNodeName = value; }
		}

		/// <summary>
		/// An implementation of the respective abstract property signifying
		/// a string used to find insert nodes.
		/// </summary>
		protected override string NodeType
		{
			get
			{
				return "InsertRow";
			}
		}

		/// <summary>
		/// An implementation of the respective abstract property signifying
		/// a string used to find conditional insert nodes.
		/// </summary>
		protected override string ConditionalNodeType
		{
			get
			{
				return "ConditionalInsertRow";
			}
		}

		#endregion
	}
}
