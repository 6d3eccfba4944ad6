using System;
using System.Data;
using Sage.AOF;
using Sage.Data.AOF;
using Sage.Messaging;

namespace AgentFramework
{
	/// <summary>
	/// A connection to the example's SQLite file through the "Pervasive" provider (026 over the
	/// Pervasive.Data.SqlClient stand-in).
	/// </summary>
	public class ItemsConnectionInfo : ConnectionInfo
	{
		private readonly string _file;

		public ItemsConnectionInfo(string file) : base("Pervasive")
		{
			_file = file;
		}

		protected override string GetConnectionString() { return "Data Source=" + _file; }
		protected override IConnectionInfo CreateType() { return new ItemsConnectionInfo(_file); }
	}

	/// <summary>
	/// Answers CountItems with the number of items and their total quantity.
	/// </summary>
	[AgentInput("Items", "System.Data.DataTable")]
	[AgentTargets("CountItems")]
	public class StockAgent : Agent
	{
		protected override void OnActivate() {}

		private string CountItems(IMessageTypeDescriptorReader reader, object argument)
		{
			DataTable items = (DataTable)workingSet.GetValue("Items");
			SuccessResponse response = new SuccessResponse(reader.MessageId);
			response.ReturnParams.Add(new ReturnParam("Count", items.Rows.Count.ToString(), "System.Int32"));
			response.ReturnParams.Add(new ReturnParam("Quantity", items.Compute("SUM(qty)", null).ToString(), "System.Int64"));
			return response.Xml;
		}
	}

	[AgentFactory]
	public class ItemAgents
	{
		/// <summary>
		/// Reads the Items table into the working set, then starts the stock agent on it.
		/// </summary>
		[AgentId("LoadItems")]
		public IAgent LoadItems()
		{
			GetDataAgent read = new GetDataAgent();
			read.ConnectionKey = "ItemsConnection";
			read.CommandGroup = DataAccessor.RawCommandsGroup;
			read.Command = "SELECT id, name, qty FROM Items ORDER BY id";
			read.ResultingTableName = "Items";

			CompositeAgent load = new CompositeAgent();
			load.AddAgent(read);
			load.AddAgent(new StockAgent());
			return load;
		}
	}

	/// <summary>
	/// The items service. Its runtime licence is issued to no one, so every caller is refused.
	/// </summary>
	public class ItemsService : ServiceBase
	{
		private static readonly string _runtimeLicense = Guid.NewGuid().ToString();

		protected override void InitializeFactory() { Factory = new ReflectionAgentFactory(); }
		protected override string RuntimeLicense { get { return _runtimeLicense; } }
		protected override string DeveloperLicense { get { return null; } }
	}
}
