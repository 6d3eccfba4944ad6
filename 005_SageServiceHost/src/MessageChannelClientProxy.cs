namespace Sage.ServiceHost
{
	using System;
	using System.Globalization;
	using System.Net;
	using System.Runtime.InteropServices;
	using Sage.Messaging;

	/// <summary>
	/// Client proxy for <see cref="IMessageChannel">IMessageChannel</see>.
	/// </summary>
	public class MessageChannelClientProxy : IMessageChannel
	{
		/// <summary>
		/// <see cref="String"/>.  The key used to create the internal message channel.
		/// </summary>
		private string _messageChannelCreateInstanceKey;

		/// <summary>
		/// <see cref="IMessageChannel"/>.  The lazily created internal message channel.
		/// </summary>
		private IMessageChannel _messageChannel;

		/// <summary>
		/// <see cref="Boolean"/>.  Whether messages are enclosed in a network broadcast envelope.
		/// </summary>
		private bool _networkBroadcast;

		/// <summary>
		/// <see cref="Boolean"/>.  Whether messages are enclosed in a return address envelope.
		/// </summary>
		private bool _returnAddress;

		/// <summary>
		/// Initializes a new instance of the <see cref="MessageChannelClientProxy"/> class.
		/// </summary>
		/// <param name="messageChannelCreateInstanceKey">The key used to create the internal message channel.</param>
		/// <param name="networkBroadcast">Whether messages are enclosed in a network broadcast envelope.</param>
		/// <param name="returnAddress">Whether messages are enclosed in a return address envelope.</param>
		public MessageChannelClientProxy(string messageChannelCreateInstanceKey, bool networkBroadcast, bool returnAddress)
		{
			_messageChannelCreateInstanceKey = messageChannelCreateInstanceKey;
			_networkBroadcast = networkBroadcast;
			_returnAddress = returnAddress;
		}

		/// <summary>
		/// Sends the message.
		/// </summary>
		/// <param name="messageTypeDescriptorAsXml">The message type descriptor as XML.</param>
		/// <param name="argument">The argument.</param>
		/// <returns>The result returned from the message handler.</returns>
		string IMessageChannel.SendMessage(string messageTypeDescriptorAsXml, object argument)
		{
			// Envelopes are added to the descriptor on every send; the argument passes through
			// unchanged.
			return InternalMessageChannel.SendMessage(EncloseMessageInEnvelopes(messageTypeDescriptorAsXml), argument);
		}

		/// <summary>
		/// Posts the message.
		/// </summary>
		/// <param name="messageTypeDescriptorAsXml">The message type descriptor as XML.</param>
		/// <param name="argument">The argument.</param>
		/// <param name="messageResponseSink">The message response sink.</param>
		void IMessageChannel.PostMessage(string messageTypeDescriptorAsXml, object argument, IPostMessageReturn messageResponseSink)
		{
			// Wrapped the same way as SendMessage, so posted and sent messages carry identical
			// envelopes.
			InternalMessageChannel.PostMessage(EncloseMessageInEnvelopes(messageTypeDescriptorAsXml), argument, messageResponseSink);
		}

		/// <summary>
		/// Gets the internal message channel.
		/// </summary>
		/// <value>The internal message channel.</value>
		private IMessageChannel InternalMessageChannel
		{
			get
			{
				// Created on first send, so failure to reach the host surfaces from SendMessage or
				// PostMessage, not the constructor. Passing true lets it reach entries whose
				// IsPublic is false.
				if (_messageChannel == null)
				{
					// Not thread-safe yet since multiple instances in same AppDomain will both use Sage.Remoting.ChannelRegistrar.LocalPipe.
					_messageChannel = ProxyFactory.InternalCreateInstance(_messageChannelCreateInstanceKey, true) as IMessageChannel;
				}

				return _messageChannel;
			}
		}

		/// <summary>
		/// Encloses the message in envelopes.
		/// </summary>
		/// <param name="messageTypeDescriptorAsXml">The message type descriptor as XML.</param>
		/// <returns>The enclosed message type descriptor.</returns>
		private string EncloseMessageInEnvelopes(string messageTypeDescriptorAsXml)
		{
			// Each step wraps the previous result. With all three applied, the return address
			// envelope is outermost, then the session envelope, then the broadcast envelope around
			// the original descriptor. Reordering changes the nesting the receiver sees.
			string messageEnclosedInEnvelopes = messageTypeDescriptorAsXml;

			if (_networkBroadcast)
			{
				// Ensure the top-most envelope is the network broadcast envelope.
				messageEnclosedInEnvelopes = EncloseMessageInNetworkBroadcastRequestEnvelope(messageEnclosedInEnvelopes);
			}

			// Added whenever the process runs in an app-server Terminal Services session, whatever
			// flags this proxy was built with.
			if (PInvoke.User32.IsAppServerTerminalServicesSession())
			{
				// Ensure the next lower envelope is the Terminal Services session envelope.
				messageEnclosedInEnvelopes = EncloseMessageInTerminalServicesSessionEnvelope(messageEnclosedInEnvelopes);
			}

			if (_returnAddress)
			{
				// Ensure the lowest envelope is the return address envelope.
				messageEnclosedInEnvelopes = EncloseMessageInReturnAddressEnvelope(messageEnclosedInEnvelopes);
			}

			return messageEnclosedInEnvelopes;
		}

		/// <summary>
		/// Encloses the message in Terminal Services session envelope.
		/// </summary>
		/// <param name="messageTypeDescriptorAsXml">The message type descriptor as XML.</param>
		/// <returns>The enclosed message type descriptor.</returns>
		private static string EncloseMessageInTerminalServicesSessionEnvelope(string messageTypeDescriptorAsXml)
		{
			MessageTypeDescriptor messageTypeDescriptor = new MessageTypeDescriptor("__ServiceHost.MessageId.TERMINAL_SERVICES_SESSION");
			// The incoming XML becomes the ExtendedXml of the new descriptor; this is how one
			// envelope nests inside another.
			messageTypeDescriptor.ExtendedXml = messageTypeDescriptorAsXml;

			IntPtr buffer = IntPtr.Zero;
			int bytesReturned = 0;

			// A zero server handle with session -1 (WTS_CURRENT_SERVER_HANDLE,
			// WTS_CURRENT_SESSION) queries the calling process's own session.
			bool querySessionInformationResult = PInvoke.WTSapi32.WTSQuerySessionInformation(
				IntPtr.Zero,
				(IntPtr)(-1),
				PInvoke.WTSapi32.WTS_INFO_CLASS.WTSUserName,
				ref buffer,
				ref bytesReturned);
			if (querySessionInformationResult)
			{
				// The string is copied out before WTSFreeMemory releases the buffer that WTS
				// allocated.
				messageTypeDescriptor["__ServiceHost.ParamName.OriginatorTerminalServicesSessionUserName"] = Marshal.PtrToStringAuto(buffer);

				PInvoke.WTSapi32.WTSFreeMemory(buffer);
				// Reset so the same variable can receive the second query's buffer.
				buffer = IntPtr.Zero;
			}
			else
			{
				// Any failed query aborts the whole send; no partly filled envelope is returned.
				throw new ServiceHostBaseException(
					string.Format(CultureInfo.InvariantCulture, "WTSQuerySessionInformation returned error={0}", Marshal.GetLastWin32Error()));
			}

			querySessionInformationResult = PInvoke.WTSapi32.WTSQuerySessionInformation(
				IntPtr.Zero,
				(IntPtr)(-1),
				PInvoke.WTSapi32.WTS_INFO_CLASS.WTSSessionId,
				ref buffer,
				ref bytesReturned);
			if (querySessionInformationResult)
			{
				// For WTSSessionId the buffer holds a 32-bit number, e.g. session 2 is stored as
				// the text "2".
				messageTypeDescriptor["__ServiceHost.ParamName.OriginatorTerminalServicesSessionId"] = Marshal.ReadInt32(buffer).ToString();

				PInvoke.WTSapi32.WTSFreeMemory(buffer);
				buffer = IntPtr.Zero;
			}
			else
			{
				throw new ServiceHostBaseException(
					string.Format(CultureInfo.InvariantCulture, "WTSQuerySessionInformation returned error={0}", Marshal.GetLastWin32Error()));
			}

			return messageTypeDescriptor.Xml;
		}

		/// <summary>
		/// Encloses the message in network broadcast request envelope.
		/// </summary>
		/// <param name="messageTypeDescriptorAsXml">The message type descriptor as XML.</param>
		/// <returns>The enclosed message type descriptor.</returns>
		private static string EncloseMessageInNetworkBroadcastRequestEnvelope(string messageTypeDescriptorAsXml)
		{
			// Carries no parameters; the message id alone marks the request for network broadcast.
			MessageTypeDescriptor messageTypeDescriptor = new MessageTypeDescriptor("__ServiceHost.MessageId.NETWORK_BROADCAST_REQUEST");
			messageTypeDescriptor.ExtendedXml = messageTypeDescriptorAsXml;

			return messageTypeDescriptor.Xml;
		}

		/// <summary>
		/// Encloses the message in return address envelope.
		/// </summary>
		/// <param name="messageTypeDescriptorAsXml">The message type descriptor as XML.</param>
		/// <returns>The enclosed message type descriptor.</returns>
		protected static string EncloseMessageInReturnAddressEnvelope(string messageTypeDescriptorAsXml)
		{
			MessageTypeDescriptor messageTypeDescriptor = new MessageTypeDescriptor("__ServiceHost.MessageId.RETURN_ADDRESS");
			messageTypeDescriptor.ExtendedXml = messageTypeDescriptorAsXml;
			// Records the local host name as the originator machine.
			messageTypeDescriptor["__ServiceHost.ParamName.OriginatorMachineName"] = Dns.GetHostName();

			return messageTypeDescriptor.Xml;
		}
	}
}
