namespace Sage.ServiceHost
{
	using System;
	using System.Collections;
	using System.Collections.Specialized;
	using System.Globalization;
	using System.ServiceProcess;
	using System.Threading;
	using Sage.Activation;
	using Sage.Diagnostics;
	using Sage.Messaging;
	using Sage.Remoting;
	using Sage.Threading;

	/// <summary>
	/// Simple implementation of a <see cref="Sage.Activation"/> factory.
	/// </summary>
	public sealed class ProxyFactory
	{
		/// <summary>
		/// <see cref="Int64"/>.  Timeout, in ticks, when waiting for a service status change.
		/// </summary>
		private const long WaitForServiceStatusTimeoutAsTicks = 100000000L;  // 10 seconds.

		/// <summary>
		/// <see cref="Boolean"/>.  Whether the type registry and channels have been set up.
		/// </summary>
		private static bool _initialized;

		/// <summary>
		/// <see cref="Hashtable"/>.  Registered types by key.
		/// </summary>
		private static System.Collections.Hashtable _typeRegistry;

		/// <summary>
		/// <see cref="Hashtable"/>.  Cached message board client proxies by name.
		/// </summary>
		private static System.Collections.Hashtable _clientProxies;

		/// <summary>
		/// <see cref="Object"/>.  Guards initialization, cleanup and the shared tables.
		/// </summary>
		private static readonly object _syncRoot = new object();

		/// <summary>
		/// Default private constructor.
		/// </summary>
		private ProxyFactory()
		{
		}

		/// <summary>
		/// Forcibly disconnects remoting proxies on program termination.
		/// </summary>
		public static void Cleanup()
		{
			lock (_syncRoot)
			{
				// Does nothing unless initialized, so repeated calls are harmless until
				// InternalCreateInstance initializes again.
				if (_initialized)
				{
					// Cleared first, so the next InternalCreateInstance rebuilds the registry and
					// registers the pipe channels again.
					_initialized = false;

					ChannelRegistrar.UnregisterPipe();

					// Dropping cached proxies discards their lazily created channels; new ones are
					// built after reinitialization.
					_clientProxies.Clear();
					_clientProxies = null;

					_typeRegistry.Clear();
					_typeRegistry = null;
				}
			}
		}

		/// <summary>
		/// Creates an object based on attributes from the XML file.
		/// </summary>
		/// <param name="key">Used to retrieve the arguments necessary to properly configure and create the type.  Typically an interface type name.</param>
		/// <returns><see cref="Object">System.Object</see> of the key's type.</returns>
		public static object CreateInstance(string key)
		{
			// Passing false refuses entries whose IsPublic is false, such as the
			// underscore-prefixed keys.
			return InternalCreateInstance(key, false);
		}

		/// <summary>
		/// Gets the local message board proxy for <see cref="Sage.Messaging.IMessageChannel">Sage.Messaging.IMessageChannel</see>.
		/// </summary>
		/// <value>The local message board proxy for <see cref="Sage.Messaging.IMessageChannel">Sage.Messaging.IMessageChannel</see>.</value>
		public static IMessageChannel LocalMessageBoardChannel
		{
			get
			{
				// The as cast yields null, rather than throwing, if the created object is not an
				// IMessageChannel.
				return CreateInstance("LocalMessageBoardChannel") as IMessageChannel;
			}
		}

		/// <summary>
		/// Gets the local message board proxy for <see cref="Sage.Messaging.ITargetCache">Sage.Messaging.ITargetCache</see>.
		/// </summary>
		/// <value>The local message board proxy for <see cref="Sage.Messaging.ITargetCache">Sage.Messaging.ITargetCache</see>.</value>
		public static ITargetCache LocalMessageBoardTargetCache
		{
			get
			{
				return CreateInstance("LocalMessageBoardTargetCache") as ITargetCache;
			}
		}

		/// <summary>
		/// Gets the server message board proxy for <see cref="Sage.Messaging.IMessageChannel">Sage.Messaging.IMessageChannel</see>.
		/// </summary>
		/// <value>The server message board proxy for <see cref="Sage.Messaging.IMessageChannel">Sage.Messaging.IMessageChannel</see>.</value>
		public static IMessageChannel ServerMessageBoardChannel
		{
			get
			{
				return CreateInstance("ServerMessageBoardChannel") as IMessageChannel;
			}
		}

		/// <summary>
		/// Gets the network broadcast message board proxy for <see cref="Sage.Messaging.IMessageChannel">Sage.Messaging.IMessageChannel</see>.
		/// </summary>
		/// <value>The network broadcast message board proxy for <see cref="Sage.Messaging.IMessageChannel">Sage.Messaging.IMessageChannel</see>.</value>
		public static IMessageChannel NetworkBroadcastMessageBoardChannel
		{
			get
			{
				return CreateInstance("NetworkBroadcastMessageBoardChannel") as IMessageChannel;
			}
		}

		/// <summary>
		/// Gets a value indicating whether this instance is server responsive.
		/// </summary>
		/// <value>
		/// <see langword="true"/> if this instance is server responsive; otherwise, <see langword="false"/>.
		/// </value>
		public static bool IsServerResponsive
		{
			get
			{
				// Reaches the non-public state entry directly. It still goes through
				// VerifyWorkstationRunning, so it may start the service and block before
				// answering.
				IServiceHostState workstationServiceHostState = InternalCreateInstance("_WorkstationServiceHostState", true) as IServiceHostState;
				return workstationServiceHostState.IsServerResponsive;
			}
		}

		/// <summary>
		/// Creates an object based on attributes from the XML file.
		/// </summary>
		/// <param name="key">Used to retrieve the arguments necessary to properly configure and create the type.  Typically an interface type name.</param>
		/// <param name="allowNonPublic"><see langword="true"/> if allow connections to non-publicly registered types; otherwise, <see langword="false"/>.</param>
		/// <returns><see cref="Object">System.Object</see> of the key's type.</returns>
		internal static object InternalCreateInstance(string key, bool allowNonPublic)
		{
			ArgumentValidator.ValidateNonEmptyString(key, "key", "Sage.ServiceHost.ProxyFactory");

			lock (_syncRoot)
			{
				// Runs on first use and again after Cleanup.
				if (!_initialized)
				{
					// Standard type registry.
					PopulateTypeRegistry();

					// Proxy server registration.
					ChannelRegistrar remotingClient = new ChannelRegistrar();
					remotingClient.RegisterClient(ChannelType.Pipe);

					ListDictionary channelProperties = new ListDictionary();
					// Channel name and pipe name are both the per-process name, so server pipes in
					// different processes do not collide.
					channelProperties.Add("name", Config.ProxyServerPipeName);
					channelProperties.Add("pipe", Config.ProxyServerPipeName);

					ChannelRegistrar remotingServer = new ChannelRegistrar();
					remotingServer.RegisterServer(ChannelType.Pipe, channelProperties);

					// Set only after every registration has succeeded; if one throws, the next call
					// starts over from PopulateTypeRegistry.
					_initialized = true;
				}

				// Verify the key is configured.
				if (!_typeRegistry.ContainsKey(key))
				{
					// Unknown keys are traced and rejected before any service check is made.
					string errorMessage = string.Format(CultureInfo.InvariantCulture, "Type not registered with specified key:  '{0}'", key);
					ErrorTrace.WriteLine(null, errorMessage);
					throw new ArgumentException(errorMessage, "key");
				}

				TypeRegistryEntry typeRegistryEntry = (TypeRegistryEntry)_typeRegistry[key];

				// Verify the key is not a private type.
				if (!allowNonPublic && !typeRegistryEntry.IsPublic)
				{
					string errorMessage = string.Format(CultureInfo.InvariantCulture, "Type specified by key '{0}' is not public.", key);
					ErrorTrace.WriteLine(null, errorMessage);
					throw new ArgumentException(errorMessage, "key");
				}

				// Runs on every creation, not only the first: each time the service is checked,
				// started or resumed if needed, and the ready event awaited.
				VerifyWorkstationRunning(true);

				return typeRegistryEntry.CreateInstance();
			}
		}

		/// <summary>
		/// Populates the type registry.
		/// </summary>
		private static void PopulateTypeRegistry()
		{
			_typeRegistry = new Hashtable();
			_clientProxies = new Hashtable();

			// Configured types go in first. The custom keys follow through Hashtable.Add, which
			// throws ArgumentException if the configuration already used one of those names.
			PopulateConfiguredCreateTypes();
			PopulateCustomCreateTypes();
		}

		/// <summary>
		/// Populates the configured create types.
		/// </summary>
		private static void PopulateConfiguredCreateTypes()
		{
			TypeFactoryReader typeFactoryReader = TypeRegistry.ProxyTypeFactoryReader;
			Hashtable typeFactoriesByTypeLookup = typeFactoryReader.TypeFactoriesByTypeLookup;

			foreach (DictionaryEntry entry in typeFactoriesByTypeLookup)
			{
				// Hashtable.Add would throw ArgumentException here; this check raises
				// TypeRegistryException instead.
				if (_typeRegistry.ContainsKey(entry.Key))
				{
					throw new TypeRegistryException("Duplicate key in type registry.");
				}

				_typeRegistry.Add(entry.Key, new TypeRegistryEntry((TypeFactory)entry.Value));
			}
		}

		/// <summary>
		/// Populates the custom create types.
		/// </summary>
		private static void PopulateCustomCreateTypes()
		{
			// Messaging support (client only, client/server invalid due to possible re-entrance).
			_typeRegistry.Add("_LocalMessageBoardChannel", new TypeRegistryEntry(Constants.IMessageChannel, Constants.TSMessagingInterfaces, SharedConstants.WorkstationPipeLocalMessageBoardUri, false));
			// Each public key is a factory delegate over a cached MessageBoardClientProxy, which
			// builds the raw channel from the matching underscore-prefixed entry.
			_typeRegistry.Add("LocalMessageBoardChannel", new TypeRegistryEntry(CreateLocalMessageBoardChannel, true));
			_typeRegistry.Add("LocalMessageBoardTargetCache", new TypeRegistryEntry(CreateLocalMessageBoardTargetCache, true));

			_typeRegistry.Add("_ServerMessageBoardChannel", new TypeRegistryEntry(Constants.IMessageChannel, Constants.TSMessagingInterfaces, SharedConstants.WorkstationPipeServerMessageBoardUri, false));
			// The server channel adds only the return address envelope.
			_typeRegistry.Add("ServerMessageBoardChannel", new TypeRegistryEntry(CreateServerMessageBoardChannel, true));

			_typeRegistry.Add("_NetworkBroadcastMessageBoardChannel", new TypeRegistryEntry(Constants.IMessageChannel, Constants.TSMessagingInterfaces, Constants.WorkstationPipeNetworkBroadcastMessageBoardUri, false));
			// The broadcast channel adds the broadcast and return address envelopes.
			_typeRegistry.Add("NetworkBroadcastMessageBoardChannel", new TypeRegistryEntry(CreateNetworkBroadcastMessageBoardChannel, true));

			// ServiceHost information.
			_typeRegistry.Add("_WorkstationServiceHostState", new TypeRegistryEntry("Sage.ServiceHost.IServiceHostState", "Sage.ServiceHost.Interfaces", Constants.WorkstationPipeServiceHostStateUri, false));
		}

		/// <summary>
		/// Gets the local message board proxy.
		/// </summary>
		/// <value>The local message board proxy.</value>
		private static MessageBoardClientProxy LocalMessageBoardProxy
		{
			get
			{
				MessageBoardClientProxy localMessageBoardProxy = null;
				// One proxy is cached per board and shared by the channel and the target cache
				// until Cleanup.
				if ((localMessageBoardProxy = (MessageBoardClientProxy)_clientProxies["LocalMessageBoardProxy"]) == null)
				{
					// Has a target cache and adds no broadcast or return address envelope.
					_clientProxies["LocalMessageBoardProxy"] = localMessageBoardProxy = new MessageBoardClientProxy("_LocalMessageBoardChannel", true, false, false);
				}

				return localMessageBoardProxy;
			}
		}

		/// <summary>
		/// Creates the local message board channel.
		/// </summary>
		/// <returns>The created local message board channel.</returns>
		private static object CreateLocalMessageBoardChannel()
		{
			return LocalMessageBoardProxy.MessageChannel;
		}

		/// <summary>
		/// Creates the local message board target cache.
		/// </summary>
		/// <returns>The created local message board target cache.</returns>
		private static object CreateLocalMessageBoardTargetCache()
		{
			return LocalMessageBoardProxy.TargetCache;
		}

		/// <summary>
		/// Creates the server message board channel.
		/// </summary>
		/// <returns>The created server message board channel.</returns>
		private static object CreateServerMessageBoardChannel()
		{
			object serverMessageBoardProxy = null;
			if ((serverMessageBoardProxy = _clientProxies["ServerMessageBoardProxy"]) == null)
			{
				_clientProxies["ServerMessageBoardProxy"] = serverMessageBoardProxy = new MessageBoardClientProxy("_ServerMessageBoardChannel", false, false, true);
			}

			return (serverMessageBoardProxy as MessageBoardClientProxy).MessageChannel;
		}

		/// <summary>
		/// Creates the network broadcast message board channel.
		/// </summary>
		/// <returns>The created network broadcast message board channel.</returns>
		private static object CreateNetworkBroadcastMessageBoardChannel()
		{
			object networkBroadcastMessageBoardProxy = null;
			if ((networkBroadcastMessageBoardProxy = _clientProxies["NetworkBroadcastMessageBoardProxy"]) == null)
			{
				_clientProxies["NetworkBroadcastMessageBoardProxy"] = networkBroadcastMessageBoardProxy = new MessageBoardClientProxy("_NetworkBroadcastMessageBoardChannel", false, true, true);
			}

			return (networkBroadcastMessageBoardProxy as MessageBoardClientProxy).MessageChannel;
		}

		/// <summary>
		/// Verifies the workstation running.
		/// </summary>
		/// <param name="startIfNeeded">Whether to start or resume the service if it is not running.</param>
		/// <returns><see langword="true"/> if successful.</returns>
		private static bool VerifyWorkstationRunning(bool startIfNeeded)
		{
			// Never returns false; every failure path throws.
			bool result = false;

			// Mono on Unix has no service manager (ServiceController throws NotImplementedException):
			// there the host's ready event alone tells that it runs.
			if (Environment.OSVersion.Platform == PlatformID.Unix)
			{
				WaitForHostReady();
				return true;
			}

			using (ServiceController serviceController = new ServiceController("Sage.ServiceHost.Host"))
			{
				// Verify service is installed.  Normally if no installed, then we throw an InvalidOperationException
				// as we can't really throw an exception from the DisplayName property.
				string displayName = string.Empty;
				try
				{
					displayName = serviceController.DisplayName;
				}
				catch (InvalidOperationException)
				{
				}

				// Verify installed.
				if (displayName.Length > 0)
				{
					// Statuses the switch does not list, including Running if the status changed
					// after this read, send no request and go on to the ready wait.
					if (ServiceControllerStatus.Running != serviceController.Status)
					{
						// When false, no control request is sent, but the ready wait below still
						// runs.
						if (startIfNeeded)
						{
							bool startService = false;

							switch (serviceController.Status)
							{
								// Already heading to Running, so this only waits. startService
								// stays false, so the final wait is not repeated.
								case ServiceControllerStatus.StartPending:
								case ServiceControllerStatus.ContinuePending:
									try
									{
										// 100,000,000 ticks of 100 ns each is 10 seconds per wait.
										serviceController.WaitForStatus(ServiceControllerStatus.Running, new TimeSpan(WaitForServiceStatusTimeoutAsTicks));
									}
									catch (System.ServiceProcess.TimeoutException e)
									{
										throw new HostUnresponsiveException("Timeout waiting for ServiceHost to go to Running state.", e);
									}

									break;

								// A pausing service must reach Paused before Continue is accepted.
								// The final wait then covers the move to Running.
								case ServiceControllerStatus.PausePending:
									try
									{
										serviceController.WaitForStatus(ServiceControllerStatus.Paused, new TimeSpan(WaitForServiceStatusTimeoutAsTicks));
										serviceController.Continue();
										startService = true;
									}
									catch (System.ServiceProcess.TimeoutException e)
									{
										throw new HostUnresponsiveException("Timeout waiting for ServiceHost to go to Paused state.", e);
									}

									break;

								// Start is valid only once the service has reached Stopped, so
								// wait for the stop to finish first.
								case ServiceControllerStatus.StopPending:
									try
									{
										// Worst case here is 10 seconds to stop, 10 more to run,
										// then up to 10 for the ready event: 30 seconds in all.
										serviceController.WaitForStatus(ServiceControllerStatus.Stopped, new TimeSpan(WaitForServiceStatusTimeoutAsTicks));
										serviceController.Start();
										startService = true;
									}
									catch (System.ServiceProcess.TimeoutException e)
									{
										throw new HostUnresponsiveException("Timeout waiting for ServiceHost to go to Stopped state.", e);
									}

									break;

								case ServiceControllerStatus.Paused:
									serviceController.Continue();
									startService = true;
									break;

								case ServiceControllerStatus.Stopped:
									serviceController.Start();
									startService = true;
									break;
							}

							if (startService)
							{
								try
								{
									serviceController.WaitForStatus(ServiceControllerStatus.Running, new TimeSpan(WaitForServiceStatusTimeoutAsTicks));
								}
								catch (System.ServiceProcess.TimeoutException e)
								{
									throw new HostUnresponsiveException("Timeout waiting for ServiceHost to go to Running state.", e);
								}
							}
						}
					}

					// Running status alone is not enough: this waits for the host's ready event
					// even when the service was already running.
					WaitForHostReady();

					result = true;
				}
				else
				{
					// A distinct exception type from the timeout cases, raised when DisplayName
					// could not be read.
					throw new ServiceNotInstalledException(string.Format(CultureInfo.InvariantCulture, "Service '{0}' is not installed.", "Sage.ServiceHost.Host"));
				}
			}

			return result;
		}

		/// <summary>
		/// Waits for host ready.
		/// </summary>
		private static void WaitForHostReady()
		{
			using (InterProcessEvent hostReadyEvent = new InterProcessEvent())
			{
				// The Global\ prefix puts the event in the global namespace, so clients in any
				// Terminal Services session wait on the same event. Failure throws
				// System.ServiceProcess.TimeoutException, not HostUnresponsiveException.
				if (!hostReadyEvent.Wait("Global\\__Sage.ServiceHost.Host_READY", 10000))
				{
					throw new System.ServiceProcess.TimeoutException("Failed to receive hostReadyEvent.");
				}
			}
		}
	}
}
