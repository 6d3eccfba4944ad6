/*
 * Publishes this process's message targets through .NET Remoting and announces each addition or
 * removal over a message channel. The constructor registers the server channel through the
 * UrlBuilder. The ITargetCache calls then lock on the proxy and hand off to a TargetContainer that
 * is created on first use. The container marshals each target at a URI built from the message id
 * and a machine/process/hash key, and records it in a two-level dictionary. It also sends a
 * TARGET_CACHE message describing the operation. The universal-target members throw
 * NotImplementedException.
 */
using System;
using System.Diagnostics;
using System.Globalization;
using System.Collections.Specialized;
using System.Runtime.Remoting;
using Sage.Diagnostics;
using Sage.Messaging;

namespace Sage.ServiceHost
{
	internal sealed class TargetCacheClientProxy : ITargetCache
	{
		public TargetCacheClientProxy( UrlBuilder urlBuilder, IMessageChannel messageChannel )
		{
			_urlBuilder = urlBuilder;
			// The server channel is registered once, at construction, before any target can be
			// marshalled at a URI on it.
			_urlBuilder.RegisterServerChannel();

			_messageChannel = messageChannel;
		}

		void ITargetCache.AddRunningTarget( string msgId, object target )
		{
			lock( this )
			{
				// An object implementing neither interface is rejected here, before anything is
				// stored or marshalled.
				if( !(target is IMessageTargetWithReturn) && !(target is IMessageTarget) )
				{
					string msg = "Target does not implement IMessageTargetWithReturn or IMessageTarget.";
					throw new ArgumentException( msg );
				}

				// The `as` cast gives null for an object that is not a MarshalByRefObject, and the
				// container's validation turns that null into an ArgumentException.
				InternalTargets.Add( msgId, target as System.MarshalByRefObject );
			}
		}

		/// <summary>
		/// Disconnects and forgets every target registered under msgId. It does nothing if msgId
		/// has no targets.
		/// </summary>
		public void RemoveRunningTargets( string msgId )
		{
			lock( this )
			{
				InternalTargets.Remove( msgId );
			}
		}

		void ITargetCache.RemoveRunningTarget( string msgId, object target )
		{
			lock( this )
			{
				InternalTargets.Remove( msgId, target as System.MarshalByRefObject );
			}
		}

		public void AddUniversalTarget( object target )
		{
			ThrowNotImplementedException( "AddUniversalTarget" );	// Will throw NotImplementedException
		}

		public void RemoveUniversalTarget( object target )
		{
			ThrowNotImplementedException( "RemoveUniversalTarget" );	// Will throw NotImplementedException
		}

		public void RemoveUniversalTargets()
		{
			ThrowNotImplementedException( "RemoveUniversalTargets" );	// Will throw NotImplementedException
		}

		/// <summary>
		/// The container is created on first access. Every shown access happens inside lock(this),
		/// so at most one instance is created.
		/// </summary>
		private TargetContainer InternalTargets
		{
			get
			{
				if( _targets == null )
					_targets = new TargetContainer( _urlBuilder, _messageChannel );

				return _targets;
			}
		}


		private class TargetContainer
		{
			private TargetContainer()
			{
			}

			public TargetContainer( UrlBuilder urlBuilder, IMessageChannel messageChannel )
			{
				_urlBuilder = urlBuilder;

				_msgDictionary = new ListDictionary();

				_messageChannel = messageChannel;
			}

			public void Add( string msgId, System.MarshalByRefObject realTarget )
			{
				ValidateMbrTarget( realTarget );

				// The outer dictionary maps msgId to an inner ListDictionary, which maps target
				// hash key to target.
				ListDictionary targetDictionary = _msgDictionary[ msgId ] as ListDictionary;

				if( targetDictionary == null )
				{
					targetDictionary = new ListDictionary();
					_msgDictionary[ msgId ] = targetDictionary;
				}

				// For machine HOST, process 1234 and hash code 5678, the key is "HOST_1234_5678".
				// The same object under the same msgId always yields the same key.
				string targetHashKey = BuildTargetHashKey( realTarget );
				string uri = _urlBuilder.GetTargetUri( msgId, targetHashKey );

				InfoTrace.WriteLine( this, "Marshalling target;  uri={0}", uri );
				// The target is published at its URI before the add message goes out, so the URL
				// carried in that message already resolves.
				System.Runtime.Remoting.RemotingServices.Marshal( realTarget, uri );

				string qualifiedTypeName = string.Empty;

				// IMessageTargetWithReturn is tested first, so an object implementing both
				// interfaces is reported as that one.
				if( realTarget is IMessageTargetWithReturn )
					qualifiedTypeName = "Sage.Messaging.IMessageTargetWithReturn";
				else if( realTarget is IMessageTarget )
					qualifiedTypeName = "Sage.Messaging.IMessageTarget";

				SendMessage( "__ServiceHost.ParamValue.OperationType.AddRunningTarget", msgId, targetHashKey, qualifiedTypeName );

				// The target is recorded only after Marshal and SendMessage succeed. If either
				// throws, the target is not stored, though an empty inner dictionary created above
				// stays in _msgDictionary.
				targetDictionary[ targetHashKey ] = realTarget;
			}

			public void Remove( string msgId, System.MarshalByRefObject realTarget )
			{
				ValidateMbrTarget( realTarget );

				ListDictionary targets = _msgDictionary[ msgId ] as ListDictionary;

				if( targets != null )
				{
					string targetHashKey = BuildTargetHashKey( realTarget );

					if( realTarget != null )
					{
						string uri = _urlBuilder.GetTargetUri( msgId, targetHashKey );

						InfoTrace.WriteLine( this, "Disconnecting target;  uri={0}", uri );

						SendMessage( "__ServiceHost.ParamValue.OperationType.RemoveRunningTarget", msgId, targetHashKey );

						RemotingServices.Disconnect( realTarget );
						targets.Remove( targetHashKey );

						// The msgId entry is dropped once its last target is removed, so later
						// lookups return null instead of an empty dictionary.
						if( targets.Count == 0 )
							_msgDictionary.Remove( msgId );
					}
				}
			}

			public void Remove( string msgId )
			{
				ListDictionary targets = _msgDictionary[ msgId ] as ListDictionary;

				if( targets != null )
				{
					// Each target is announced and disconnected inside the loop. The inner
					// dictionary is cleared only after the loop, so its Values are not modified
					// while being enumerated.
					foreach( System.MarshalByRefObject realTarget in targets.Values )
					{
						SendMessage( "__ServiceHost.ParamValue.OperationType.RemoveRunningTarget", msgId, BuildTargetHashKey( realTarget ) );

						RemotingServices.Disconnect( realTarget );
					}

					targets.Clear();
					_msgDictionary.Remove( msgId );
				}
			}

			private IMessageChannel MessageChannel
			{
				get{ return _messageChannel; }
			}

			private static string BuildTargetHashKey( object target )
			{
				return string.Format( CultureInfo.InvariantCulture, "{0}_{1}_{2}",
					Environment.MachineName,
					Process.GetCurrentProcess().Id,
					target.GetHashCode() );
			}

			private static void ValidateMbrTarget( System.MarshalByRefObject realTarget )
			{
				if( realTarget == null )
				{
					string msg = "Message target does not derive from MarshalByRefObject.";
					throw new ArgumentException( msg );
				}
			}

			/// <summary>
			/// Passes an empty type name, which the four-argument overload leaves out of the
			/// message.
			/// </summary>
			private void SendMessage( string operationType, string msgIdForTarget, string targetId )
			{
				SendMessage( operationType, msgIdForTarget, targetId, string.Empty );
			}

			private void SendMessage( string operationType, string msgIdForTarget, string targetId, string qualifiedTypeName )
			{
				MessageTypeDescriptor message = new MessageTypeDescriptor( "__ServiceHost.MessageId.TARGET_CACHE" );

				message[ "__ServiceHost.ParamName.OperationType" ] = operationType;
				message[ "__ServiceHost.ParamName.TargetMsgId" ] = msgIdForTarget;
				message[ "__ServiceHost.ParamName.TargetId" ] = targetId;
				message[ "__ServiceHost.ParamName.Url" ] = _urlBuilder.GetTargetUrl( msgIdForTarget, targetId );

				if( qualifiedTypeName != null && qualifiedTypeName.Length > 0 )
				{
					message[ "__ServiceHost.ParamName.QualifiedTypeName" ] = qualifiedTypeName;
				}

				InfoTrace.WriteLine( this, "Sending '{0}' for target at url='{1}' (msgIdForTarget='{2}' targetId='{3}')",
					operationType, message[ "__ServiceHost.ParamName.Url" ], msgIdForTarget, targetId );

				// The descriptor is sent as its XML text.
				MessageChannel.SendMessage( message.Xml, null );
			}


			private IMessageChannel _messageChannel;
			private UrlBuilder _urlBuilder;
			private ListDictionary _msgDictionary;
		}


		private void ThrowNotImplementedException( string methodName )
		{
			// For example, the message reads
			// "Sage.ServiceHost.TargetCacheClientProxy.AddUniversalTarget is not implemented."
			string msg = string.Format( CultureInfo.InvariantCulture, "{0}.{1} is not implemented.", GetType().FullName, methodName );
			throw new NotImplementedException( msg );
		}


		private UrlBuilder _urlBuilder;
		private TargetContainer _targets;
		private IMessageChannel _messageChannel;
	}
}
