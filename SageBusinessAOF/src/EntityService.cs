using System;
using System.Collections;
using System.IO;
using Sage.AOF;
using Sage.Data.AOF;
using Sage.Diagnostics;

namespace Sage.Business.AOF
{
	/// <summary>
	/// Runs "service:command" for a connection. The service is, in this order: an agent factory
	/// registered under that name (&lt;AgentFactories&gt;&lt;AgentFactory Name Assembly Type Codebase/&gt;
	/// in the domain services folder), whose agent of that id runs on a working set holding the
	/// inputs and the connection; a service of the domain services (&lt;Services&gt;&lt;Service/&gt;,
	/// ServiceBase), which gets no licence keys from here; otherwise a data command group, whose
	/// command runs through DataAccessor (a returned table under the first output name).
	/// </summary>
	public class EntityService
	{
		/// <summary>
		/// The working-set key naming the key that holds the connection (as 018's data agents read it).
		/// </summary>
		public const string DefaultConnectionKey = "DefaultConnectionKey";
		private const string ConnectionKey = "EntityServiceConnection";
		private static AgentFactoryProvider _factories;

		private readonly IConnectionInfo _connectionInfo;

		public EntityService(IConnectionInfo connectionInfo)
		{
			_connectionInfo = connectionInfo;
		}

		/// <summary>
		/// The connection held under the key that the working set's "DefaultConnectionKey" names, or null.
		/// </summary>
		public static IConnectionInfo GetDefaultConnection(WorkingSet workingSet)
		{
			ArgumentValidator.ValidateNonNullReference(workingSet, "workingSet", "EntityService");
			string key = workingSet.Contains(DefaultConnectionKey) ? workingSet.GetValue(DefaultConnectionKey) as string : null;
			return key != null && key.Length > 0 && workingSet.Contains(key) ? workingSet.GetValue(key) as IConnectionInfo : null;
		}

		public void Execute(string command)
		{
			Run(command, null, null);
		}

		public void Execute(string command, Hashtable inputParameters)
		{
			Run(command, inputParameters, null);
		}

		public Hashtable ExecuteAndReturn(string command, string[] outputParameters)
		{
			return Run(command, null, outputParameters);
		}

		public Hashtable ExecuteAndReturn(string command, Hashtable inputParameters, string[] outputParameters)
		{
			return Run(command, inputParameters, outputParameters);
		}

		/// <summary>
		/// The folder of the domain services' registration files, as 009 Services reads it.
		/// </summary>
		public static string DomainServicesFolder
		{
			get { return Path.Combine(Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Sage"), "AOFServices"), "Domain"); }
		}

		private Hashtable Run(string command, Hashtable inputParameters, string[] outputParameters)
		{
			ArgumentValidator.ValidateNonEmptyString(command, "command", GetType().Name);
			int colon = command.IndexOf(':');
			if (colon <= 0)
			{
				throw new ArgumentException(string.Format("The command \"{0}\" is not of the form service:command.", command), "command");
			}
			string serviceName = command.Substring(0, colon);
			string commandName = command.Substring(colon + 1);

			Hashtable input = inputParameters != null ? (Hashtable)inputParameters.Clone() : new Hashtable();
			if (_connectionInfo != null)
			{
				input[DefaultConnectionKey] = ConnectionKey;
				input[ConnectionKey] = _connectionInfo;
			}
			string[] outputs = outputParameters != null ? outputParameters : new string[0];

			IAgentFactory factory = Factories != null ? Factories.GetFactory(serviceName) : null;
			if (factory == null && Services.DomainServices.Contains(serviceName))
			{
				IService service = Services.DomainServices.Service(serviceName, new string[0]);
				return service.ExecuteAndReturn(commandName, input, outputs);
			}

			IAgent agent;
			if (factory != null)
			{
				agent = factory.GetAgent(commandName);
				if (agent == null)
				{
					throw new ArgumentException(string.Format("The service {0} has no command {1}.", serviceName, commandName), "command");
				}
			}
			else if (outputs.Length > 0)
			{
				GetDataAgent getData = new GetDataAgent();
				getData.CommandGroup = serviceName;
				getData.Command = commandName;
				getData.ResultingTableName = outputs[0];
				agent = getData;
			}
			else
			{
				ExecuteNonQueryCommandAgent nonQuery = new ExecuteNonQueryCommandAgent();
				nonQuery.CommandGroup = serviceName;
				nonQuery.Command = commandName;
				agent = nonQuery;
			}

			WorkingSet workingSet = new WorkingSet();
			workingSet.ImportValues(input);
			agent.Activate(workingSet);
			return workingSet.ExportValues(outputs);
		}

		private static AgentFactoryProvider Factories
		{
			get
			{
				lock (typeof(EntityService))
				{
					if (_factories == null && Directory.Exists(DomainServicesFolder))
					{
						_factories = new AgentFactoryProvider(DomainServicesFolder);
					}
					return _factories;
				}
			}
		}
	}
}
