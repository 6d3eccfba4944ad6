using System;
using System.Collections;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Messaging;

namespace Sage.Remoting
{
	/// <summary>
	/// Kinds of remoting channel the registrar sets up. Both are the local pipe channel.
	/// </summary>
	public enum ChannelType
	{
		Pipe,
		NamedPipe
	}

	/// <summary>
	/// Registers the local pipe remoting channels: pipe://name/object.rem URLs. The pipe is the
	/// framework's IPC channel (a named pipe on Windows, a socket under Mono on Unix), so a
	/// pipe:// URL is the ipc:// URL of the same name. A channel already registered here under its
	/// name is left as it is.
	/// </summary>
	public class ChannelRegistrar
	{
		private const string PipeScheme = "pipe://";
		private const string IpcTypes = "System.Runtime.Remoting.Channels.Ipc.{0}, System.Runtime.Remoting, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089";
		private static readonly Hashtable _registered = new Hashtable();

		public void RegisterClient(ChannelType type)
		{
			lock (_registered)
			{
				if (!_registered.Contains(PipeClientChannel.Name))
				{
					Register(PipeClientChannel.Name, new PipeClientChannel((IChannelSender)CreateIpcChannel("IpcClientChannel", new Hashtable())));
				}
			}
		}

		/// <summary>
		/// properties: "name", the channel name, and "pipe", the pipe the server listens on.
		/// </summary>
		public void RegisterServer(ChannelType type, IDictionary properties)
		{
			lock (_registered)
			{
				string name = (string)properties["name"];
				if (!_registered.Contains(name))
				{
					Hashtable ipcProperties = new Hashtable();
					ipcProperties["name"] = name;
					ipcProperties["portName"] = properties["pipe"];
					Register(name, (IChannel)CreateIpcChannel("IpcServerChannel", ipcProperties));
				}
			}
		}

		/// <summary>
		/// Unregisters every channel registered here, so the next registration starts anew.
		/// </summary>
		public static void UnregisterPipe()
		{
			lock (_registered)
			{
				foreach (IChannel channel in _registered.Values)
				{
					IChannelReceiver receiver = channel as IChannelReceiver;
					if (receiver != null)
					{
						receiver.StopListening(null);
					}
					ChannelServices.UnregisterChannel(channel);
				}
				_registered.Clear();
			}
		}

		private static void Register(string name, IChannel channel)
		{
			ChannelServices.RegisterChannel(channel, false);
			_registered.Add(name, channel);
		}

		/// <summary>
		/// Sage.Core references no System.Runtime.Remoting, so the IPC channels are made by name.
		/// </summary>
		private static object CreateIpcChannel(string typeName, IDictionary properties)
		{
			Type type = Type.GetType(string.Format(IpcTypes, typeName), true);
			return Activator.CreateInstance(type, new object[] { properties, null });
		}

		/// <summary>
		/// The client side: takes pipe:// URLs as the IPC client channel's ipc:// URLs.
		/// </summary>
		private sealed class PipeClientChannel : IChannelSender
		{
			public const string Name = "pipe client";
			private readonly IChannelSender _ipc;

			public PipeClientChannel(IChannelSender ipc)
			{
				_ipc = ipc;
			}

			public string ChannelName { get { return Name; } }

			public int ChannelPriority { get { return _ipc.ChannelPriority; } }

			public string Parse(string url, out string objectURI)
			{
				return _ipc.Parse(ToIpc(url), out objectURI);
			}

			public IMessageSink CreateMessageSink(string url, object remoteChannelData, out string objectURI)
			{
				IMessageSink sink = _ipc.CreateMessageSink(ToIpc(url), remoteChannelData, out objectURI);
				return sink != null ? new PipeUrlSink(sink) : null;
			}

			internal static string ToIpc(string url)
			{
				if (url != null && url.StartsWith(PipeScheme, StringComparison.OrdinalIgnoreCase))
				{
					return "ipc://" + url.Substring(PipeScheme.Length);
				}
				return url;
			}
		}

		/// <summary>
		/// Gives the IPC sinks each call's object URL in its ipc:// form.
		/// </summary>
		private sealed class PipeUrlSink : IMessageSink
		{
			private readonly IMessageSink _next;

			public PipeUrlSink(IMessageSink next)
			{
				_next = next;
			}

			public IMessageSink NextSink { get { return _next; } }

			public IMessage SyncProcessMessage(IMessage msg)
			{
				return _next.SyncProcessMessage(ToIpc(msg));
			}

			public IMessageCtrl AsyncProcessMessage(IMessage msg, IMessageSink replySink)
			{
				return _next.AsyncProcessMessage(ToIpc(msg), replySink);
			}

			private static IMessage ToIpc(IMessage msg)
			{
				msg.Properties["__Uri"] = PipeClientChannel.ToIpc((string)msg.Properties["__Uri"]);
				return msg;
			}
		}
	}
}
