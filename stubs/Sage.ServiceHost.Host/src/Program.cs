// Stand-in for the Sage.ServiceHost.Host Windows service, which is not in the tree: a plain
// program that serves its clients' objects on this machine's pipe channel.
using System;
using System.Collections.Specialized;
using System.Runtime.Remoting;
using Sage.Remoting;
using Sage.Threading;
using TS.MessageBoard;

namespace Sage.ServiceHost
{
	internal sealed class Program
	{
		private const string WorkstationPipe = "Sage.ServiceHost.Host.WorkstationPipe";
		private const string ReadyEvent = "Global\\__Sage.ServiceHost.Host_READY";

		/// <summary>
		/// Serves the message boards and the host state at pipe://Sage.ServiceHost.Host.WorkstationPipe/,
		/// sets the ready event and runs until Enter or the end of its input.
		/// </summary>
		private static void Main()
		{
			// The client channel reaches the targets that client processes publish.
			new ChannelRegistrar().RegisterClient(ChannelType.Pipe);
			ListDictionary channelProperties = new ListDictionary();
			channelProperties.Add("name", WorkstationPipe);
			channelProperties.Add("pipe", WorkstationPipe);
			new ChannelRegistrar().RegisterServer(ChannelType.Pipe, channelProperties);

			// On one machine alone it is its own server and its whole network: the three boards
			// deliver to the same targets.
			LocalMessageBoard board = new LocalMessageBoard();
			RemotingServices.Marshal(new MessageBoardChannel(board), "LocalMessageBoard.rem");
			RemotingServices.Marshal(new MessageBoardChannel(board), "ServerMessageBoard.rem");
			RemotingServices.Marshal(new MessageBoardChannel(board), "NetworkBroadcastMessageBoard.rem");
			RemotingServices.Marshal(new ServiceHostState(new ConfigureServiceHost()), "ServiceHostState.rem");

			using (InterProcessEvent ready = new InterProcessEvent())
			{
				ready.Set(ReadyEvent);
				Console.WriteLine("Serving pipe://{0}/; Enter stops.", WorkstationPipe);
				Console.ReadLine();
				ready.Reset(ReadyEvent);
			}
			ChannelRegistrar.UnregisterPipe();
		}
	}
}
