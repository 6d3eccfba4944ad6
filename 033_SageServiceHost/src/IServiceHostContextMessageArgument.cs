using System;
using System.Diagnostics.CodeAnalysis;
using Sage.Messaging;

namespace Sage.ServiceHost
{
	/// <summary>
	/// Interface for passing the return channel and the ServiceHost context wrapped argument to a target service.
	/// </summary>
	/// <remarks>
	/// The ServiceHost uses this to delegate a message to a service.
	/// It also supplies the callback channel reference that the service can use
	/// to communicate back to the originating service (if any).
	/// </remarks>
	public interface IServiceHostContextMessageArgument
	{
		/// <summary>
		/// Gets the message board channel belonging to the sender of the message.
		/// </summary>
		/// <value>The originator message board channel.</value>
		IMessageChannel OriginatorMessageBoardChannel { get; }

		/// <summary>
		/// Gets the inner <see cref="object"/> message argument.
		/// </summary>
		/// <value>The <see cref="object"/> argument type sent as the payload to the destination service.</value>
		Object InnerMessageArgument { get; }
	}
}
