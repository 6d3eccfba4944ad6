using System;

namespace Sage.ServiceHost
{
	/// <summary>
	/// OperationModes is a bit mask used to indicate whether the ServiceHost is allowed to run in workstation 
	/// and/or server modes.  
	/// </summary>
	[Flags]
	public enum OperationModes
	{
		/// <summary>
		/// Values combine as bits: Workstation | Server (3) allows both modes, and None (0) allows
		/// neither.
		/// </summary>
		None = 0,
		Workstation = 1,
		Server = 2
	}

	/// <summary>
	/// WorkstationConnectedState is used to indicate whether the connection between a Workstation class service and its servers' service is
	/// established or lost.
	/// </summary>
	public enum WorkstationConnectedState
	{
		/// <summary>
		/// Not a flag set. None is what an unassigned value reads as, so it stays distinct from
		/// both Connected and Disconnected.
		/// </summary>
		None = 0,
		Connected = 1,
		Disconnected = 2,
	}

	/// <summary>
	/// Interface defines access to the ServiceHost runtime environment exposed to the service.
	/// </summary>
	public interface IConfigureServiceHost
	{
		/// <summary>
		/// Gets the supported <see cref="OperationModes"/>.
		/// </summary>
		/// <value>The supported <see cref="OperationModes"/>.</value>
		OperationModes OperationModes { get; }
		/// <summary>
		/// Gets the state of the connection between this workstation and the server.
		/// </summary>
		/// <value>
		/// 	The current <see cref="WorkstationConnectedState"/>.
		/// </value>
		WorkstationConnectedState WorkstationConnectedState { get; }

		/// <summary>
		/// Gets the name of the server.
		/// </summary>
		/// <value>The name of the server.</value>
		string ServerName { get; }
	}
}
