// Stand-in for the message board channel of the Sage.ServiceHost.Host Windows service.
using System;
using System.Collections;
using Sage.Messaging;
using TS.MessageBoard;

namespace Sage.ServiceHost
{
	/// <summary>
	/// A message board reached through remoting. Messages come in their envelopes; the targets
	/// are the client processes' published objects, added and removed by TARGET_CACHE messages.
	/// </summary>
	internal sealed class MessageBoardChannel : MarshalByRefObject, IMessageChannel
	{
		private const string TargetCache = "__ServiceHost.MessageId.TARGET_CACHE";
		private static readonly string[] Envelopes = { "__ServiceHost.MessageId.RETURN_ADDRESS",
			"__ServiceHost.MessageId.TERMINAL_SERVICES_SESSION", "__ServiceHost.MessageId.NETWORK_BROADCAST_REQUEST" };

		private readonly LocalMessageBoard _board;
		private readonly Hashtable _targets = new Hashtable();

		public MessageBoardChannel(LocalMessageBoard board)
		{
			_board = board;
		}

		/// <summary>
		/// Served as long as the host runs.
		/// </summary>
		public override object InitializeLifetimeService()
		{
			return null;
		}

		public string SendMessage(string xmlTypeDescriptor, object argument)
		{
			string message = Open(xmlTypeDescriptor);
			MessageTypeDescriptorReader reader = new MessageTypeDescriptorReader(message);
			if (reader.MessageId == TargetCache)
			{
				UpdateTargets(reader);
				return new SuccessResponse(TargetCache).Xml;
			}
			return _board.SendMessage(message, argument);
		}

		public void PostMessage(string xmlTypeDescriptor, object argument, IPostMessageReturn messageResponseSink)
		{
			_board.PostMessage(Open(xmlTypeDescriptor), argument,
				messageResponseSink != null ? new MessageResponseHandler(messageResponseSink.PostMessageReturn) : null);
		}

		/// <summary>
		/// The message inside its envelopes (return address, session, network broadcast).
		/// </summary>
		private static string Open(string xmlTypeDescriptor)
		{
			MessageTypeDescriptorReader reader = new MessageTypeDescriptorReader(xmlTypeDescriptor);
			while (Array.IndexOf(Envelopes, reader.MessageId) >= 0)
			{
				xmlTypeDescriptor = reader.ExtendedXml;
				reader = new MessageTypeDescriptorReader(xmlTypeDescriptor);
			}
			return xmlTypeDescriptor;
		}

		/// <summary>
		/// A client's target, held here so that the board compares local objects and not proxies.
		/// </summary>
		private sealed class RemoteTarget : IMessageTargetWithReturn
		{
			private readonly IMessageTargetWithReturn _proxy;

			public RemoteTarget(IMessageTargetWithReturn proxy)
			{
				_proxy = proxy;
			}

			public string ReceiveMessage(string xmlTypeDescriptor, object argument)
			{
				return _proxy.ReceiveMessage(xmlTypeDescriptor, argument);
			}
		}

		/// <summary>
		/// AddRunningTarget connects to the target at its URL and registers it for its message id;
		/// RemoveRunningTarget drops it.
		/// </summary>
		private void UpdateTargets(MessageTypeDescriptorReader reader)
		{
			string msgId = reader["__ServiceHost.ParamName.TargetMsgId"];
			string key = msgId + "/" + reader["__ServiceHost.ParamName.TargetId"];
			lock (_targets)
			{
				if (reader["__ServiceHost.ParamName.OperationType"] == "__ServiceHost.ParamValue.OperationType.AddRunningTarget")
				{
					// Like the local board, it answers only targets with return.
					if (reader["__ServiceHost.ParamName.QualifiedTypeName"] != "Sage.Messaging.IMessageTargetWithReturn")
					{
						return;
					}
					object target = new RemoteTarget((IMessageTargetWithReturn)Activator.GetObject(typeof(IMessageTargetWithReturn), reader["__ServiceHost.ParamName.Url"]));
					_targets[key] = target;
					_board.TargetCache.AddRunningTarget(msgId, target);
				}
				else if (_targets.Contains(key))
				{
					_board.TargetCache.RemoveRunningTarget(msgId, _targets[key]);
					_targets.Remove(key);
				}
			}
		}
	}
}
