// Stand-in for the host state object of the Sage.ServiceHost.Host Windows service.
using System;

namespace Sage.ServiceHost
{
	/// <summary>
	/// The server answers when this machine is the server, or when the workstation reached it.
	/// </summary>
	internal sealed class ServiceHostState : MarshalByRefObject, IServiceHostState
	{
		private readonly IConfigureServiceHost _configuration;

		public ServiceHostState(IConfigureServiceHost configuration)
		{
			_configuration = configuration;
		}

		public override object InitializeLifetimeService()
		{
			return null;
		}

		public bool IsServerResponsive
		{
			get
			{
				return _configuration.OperationModes == OperationModes.Server
					|| _configuration.WorkstationConnectedState == WorkstationConnectedState.Connected;
			}
		}
	}
}
