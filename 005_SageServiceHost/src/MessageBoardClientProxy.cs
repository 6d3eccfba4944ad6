namespace Sage.ServiceHost
{
	using System;
	using Sage.Messaging;

	/// <summary>
	/// Client proxy for <see cref="Sage.Messaging.IMessageChannel">IMessageChannel</see>.
	/// </summary>
	internal class MessageBoardClientProxy
	{
		/// <summary>
		/// <see cref="String"/>.  The key used to create the underlying message channel.
		/// </summary>
		private string _createInstanceKey;

		/// <summary>
		/// <see cref="IMessageChannel"/>.  The lazily created message channel.
		/// </summary>
		private IMessageChannel _messageChannel;

		/// <summary>
		/// <see cref="ITargetCache"/>.  The lazily created target cache.
		/// </summary>
		private ITargetCache _targetCache;

		/// <summary>
		/// <see cref="Boolean"/>.  Whether this proxy supports a target cache.
		/// </summary>
		private bool _hasTargetCache;

		/// <summary>
		/// <see cref="Boolean"/>.  Whether messages are enclosed in a network broadcast envelope.
		/// </summary>
		private bool _networkBroadcast;

		/// <summary>
		/// <see cref="Boolean"/>.  Whether messages are enclosed in a return address envelope.
		/// </summary>
		private bool _returnAddress;

		/// <summary>
		/// Initializes a new instance of the <see cref="MessageBoardClientProxy"/> class.
		/// </summary>
		/// <param name="createInstanceKey">The key used to create the underlying message channel.</param>
		/// <param name="hasTargetCache">Whether this proxy supports a target cache.</param>
		/// <param name="networkBroadcast">Whether messages are enclosed in a network broadcast envelope.</param>
		/// <param name="returnAddress">Whether messages are enclosed in a return address envelope.</param>
		public MessageBoardClientProxy(string createInstanceKey, bool hasTargetCache, bool networkBroadcast, bool returnAddress)
		{
			// Only stores settings; nothing is connected until MessageChannel or TargetCache is
			// first read.
			_createInstanceKey = createInstanceKey;
			_hasTargetCache = hasTargetCache;
			_networkBroadcast = networkBroadcast;
			_returnAddress = returnAddress;
		}

		/// <summary>
		/// Gets the message channel.
		/// </summary>
		/// <value>The message channel.</value>
		public IMessageChannel MessageChannel
		{
			get
			{
				// Creation is deferred to first use, and the channel keeps the envelope flags
				// given to this proxy's constructor.
				if (_messageChannel == null)
				{
					// Not thread-safe since multiple instances in same AppDomain will both use Sage.Remoting.ChannelRegistrar.LocalPipe.
					_messageChannel = new MessageChannelClientProxy(_createInstanceKey, _networkBroadcast, _returnAddress);
				}

				return _messageChannel;
			}
		}

		/// <summary>
		/// Gets the target cache.
		/// </summary>
		/// <value>The target cache.</value>
		public ITargetCache TargetCache
		{
			get
			{
				// Checked before the cached value, so a proxy built without a target cache throws
				// on every request rather than returning null.
				if (!_hasTargetCache)
				{
					throw new InvalidOperationException("TargetCache requested from proxy which does not support a target cache");
				}

				if (_targetCache == null)
				{
					// Reads the MessageChannel property, so asking for the target cache also
					// creates the channel, and both share one underlying channel.
					_targetCache = new TargetCacheClientProxy(new LocalPipeUrlBuilder(), MessageChannel);
				}

				return _targetCache;
			}
		}
	}
}
