/*
 * Base class for agents that run a fixed activation pipeline over a working set and answer
 * messages by reflection. Activate stores the working set and then, unless an Activating
 * subscriber cancels, checks declared inputs, registers declared message targets on the scoped
 * message boards, runs the subclass's OnActivate, checks declared outputs and raises Activated. An
 * exception from any stage is offered to ActivationError subscribers; if none marks it handled, it
 * is wrapped with the name of the failing stage, logged and rethrown. Registered target names are
 * recorded per scope so that Dispose can remove them again. Incoming messages are dispatched to
 * the instance method whose name equals the message id.
 */
using System;
using System.Threading;
using System.Collections;
using System.ComponentModel;
using System.Xml;
using System.Xml.Serialization;
using System.Text;
using System.Reflection;
using System.Collections.Specialized;

using Sage.Diagnostics;
using Sage.Messaging;

namespace Sage.AOF
{
	#region interface IAgent
	public abstract class Agent : IAgent, IComponent, IMessageTargetWithReturn, IDisposable
	{
		#region protected fields
        /// <summary>
        /// Subclass hook for the agent's work. Activate calls it only after inputs are validated
        /// and targets are registered, and checks the declared outputs right after it returns, so
        /// those outputs must be in the working set by then.
        /// </summary>
        protected abstract void OnActivate();
		#endregion

		protected Agent()
		{
			// One list per scope, so AddMessageTargets can append to a scope's list and Dispose
			// can walk all three scopes without creating lists on demand.
			_ScopeToTargets.Add( WorkingSetScope.Local, new System.Collections.Specialized.StringCollection() );
			_ScopeToTargets.Add( WorkingSetScope.AppDomain, new System.Collections.Specialized.StringCollection() );
			_ScopeToTargets.Add( WorkingSetScope.Machine, new System.Collections.Specialized.StringCollection() );
			
			// The default name is the short type name, so an agent of class Foo.BarAgent starts as
			// "BarAgent". Activate's error message appends the instance name only when it differs
			// from this.
			_instanceName = this.GetType().Name;
		}

		#region private fields
		private WorkingSet       _workingSet;
		private string           _instanceName;
		private ISite            _site;
		/// <summary>
		/// Maps each WorkingSetScope to a StringCollection of the target names this agent
		/// registered on that scope's message board.
		/// </summary>
		private Hashtable        _ScopeToTargets = new Hashtable();
		#endregion

		#region Public properties
		[Description( "The unique name for this agent" )]
		[XmlAttribute]
		[Category( "Agent Properties" )]
		public string InstanceName
		{
			get { return _instanceName; }
			// The incoming value is stored only when a name is already set. When the current name
			// is null or empty, it is reset to the type name and the value is ignored.
			set
			{
				if ( _instanceName == null || _instanceName.Length == 0 )
				{
					_instanceName = this.GetType().Name;
				}
				else
				{
					_instanceName = value;
				}
			}
		}
		#endregion

		#region Internal properties
		/// <summary>
		/// Null until Activate stores it. Dispose reaches the message boards through it only for
		/// recorded targets, and targets are recorded only after Activate has set it.
		/// </summary>
		protected WorkingSet workingSet
		{
			get { return _workingSet; }
		}
		#endregion
		
		#region agent events
		// Before Active Event
		public event ActivatingAgentEventHandler Activating;

		// After Active Event
		public event AgentActivatedEventHandler  Activated;

		// Agent ErrorEvent
		public event OnActivateErrorEventHandler ActivationError;
		#endregion

		public void Activate (WorkingSet workingSet)
		{
			ArgumentValidator.ValidateNonNullReference( workingSet, "WorkingSet", this.GetType().Name );

			// Stored before any stage runs, so the event args, the validators and OnActivate all
			// see the same working set.
			_workingSet = workingSet;

			// Holds the last stage entered so a failure can name it. For example, a missing input
			// in an agent of class FooAgent named "Main" gives "Activation error during
			// ValidateInputs in FooAgent(Main)".
			string stage = string.Empty;

			try
			{
				stage = "OnBeforeActivate";
				// A cancelled activation skips every later stage without an error, and Activated
				// is not raised.
				if ( OnBeforeActivate() )
				{
					stage = "ValidateInputs";
					ValidateInputs();
					
					stage = "AddMessageTargets";
					AddMessageTargets();

					stage = "OnActivate";
					OnActivate();

					stage = "ValidateOutputs";
					ValidateOutputs();

					stage = "OnAfterActivate";
					OnAfterActivate();
				}
			}
			catch ( Exception e )
			{
				// A handled error is swallowed: Activate returns normally even though the stages
				// after the failing one never ran.
				if ( !HandleActivationError( e ) )
				{
					string msg = string.Format( "Activation error during {0} in {1}", stage, this.GetType().Name );
					if ( GetType().Name != InstanceName )
					{
						msg += string.Format( "({0})", InstanceName );
					}
					
					Exception a = new Exception( msg, e );
					EventLogger.LogException( a );
					throw a;
				}
			}
		}

		private bool OnBeforeActivate()
		{
			// True means activation should go ahead, and that is also the result when nobody
			// subscribes.
			bool proceed = true;

			// fire the "Before" event
			if ( Activating != null )
			{
				ActivatingAgentEventArgs before = new ActivatingAgentEventArgs( this.workingSet );
				Activating( this, before );

				// All subscribers share one args object, so the last value any of them leaves in
				// CancelActivate decides.
				proceed = !before.CancelActivate;
			}

			return proceed;
		}

		private void OnAfterActivate()
		{
			// fire the "After" event
			if ( Activated != null )
			{
				Activated( this, new AgentActivatedEventArgs( this.workingSet ) );
			}
		}

		/// <summary>
		/// Returns false when nobody subscribes, which makes Activate wrap and rethrow. A
		/// subscriber suppresses the exception by setting ErrorHandled on the args.
		/// </summary>
		private bool HandleActivationError( Exception error )
		{
			bool errorHandled = false;

			if ( this.ActivationError != null )
			{
				OnAgentErrorEventArgs onError = new OnAgentErrorEventArgs( 
										error,
										this.workingSet );

				ActivationError( this, onError );

				errorHandled = onError.ErrorHandled;
			}

			return errorHandled;
		}

		/// <summary>
		/// Logs and throws an ArgumentException, with key as the parameter name, if the key is
		/// absent. It does the same if the value's type matches the required name neither as the
		/// full name of its class or one of its base classes, nor as the name of an interface it
		/// implements.
		/// </summary>
		protected void ValidateWorkingSetContents( string key, string type )
		{
			string errorMessage;

			if ( !_workingSet.Contains( key ) )
			{
				errorMessage = string.Format( Thread.CurrentThread.CurrentCulture, StringTable.GetString( "RequiredValueNotInWorkingSetFormat" ), key, GetType().Name );
				EventLogger.WriteMessage( this.GetType().Name, errorMessage, MessageType.Exception );
				throw new ArgumentException( errorMessage, key );
			}

			object o = _workingSet.GetValue( key );

			if ( !(WalkTypeMatch( o.GetType(), type )) )
			{
				// type of loose object in the message board doesn't match requirements
				// so make sure it doesn't implement the interface we're looking for.
				if ( o.GetType().GetInterface( type ) == null )
				{
					errorMessage = string.Format( Thread.CurrentThread.CurrentCulture, StringTable.GetString( "WrongValueTypeInWorkingSetFormat" ), key, o.GetType().FullName, type, GetType().Name );
					EventLogger.WriteMessage( this.GetType().Name, errorMessage, MessageType.Exception );
					throw new ArgumentException( errorMessage, key );
				}
			}
		}

		/// <summary>
		/// Recurses up BaseType and compares full names exactly. For an ArrayList value and
		/// "System.Object", ArrayList fails, Object matches and the result is true. Going past
		/// Object gives a null type and false.
		/// </summary>
		protected bool WalkTypeMatch( Type testType, string type )
		{
			if ( testType == null )
			{
				return false;
			}
			else if ( testType.FullName == type )
			{
				return true;
			}

			return WalkTypeMatch( testType.BaseType, type );
		}

		protected void ValidateInputs()
		{
			// Inherited attributes are included. Inputs are checked only when exactly one
			// AgentInputAttribute is found, so an agent without one has nothing validated.
			object[] attributes = this.GetType().GetCustomAttributes( typeof( AgentInputAttribute ), true );
			if ( attributes != null && attributes.Length == 1 )
			{
				Hashtable namesToTypes = ( (AgentInputAttribute)attributes[0] ).NamesAndTypes;

				foreach ( string key in namesToTypes.Keys )
				{
					// Names and types are used exactly as the attribute split them on commas, so
					// each type string must equal a full type name or an interface name character
					// for character.
					ValidateWorkingSetContents( key, namesToTypes[key].ToString() );
				}
			}
		}

		protected void ValidateOutputs()
		{
			// Runs after OnActivate, so it checks the values OnActivate was supposed to write into
			// the working set.
			object[] attributes = this.GetType().GetCustomAttributes( typeof( AgentOutputAttribute ), true );
			if ( attributes != null && attributes.Length == 1 )
			{
				Hashtable namesToTypes = ( (AgentOutputAttribute)attributes[0] ).NamesAndTypes;

				foreach ( string key in namesToTypes.Keys )
				{
					ValidateWorkingSetContents( key, namesToTypes[key].ToString() );
				}
			}
		}
		
		/// <summary>
		/// AgentTargetsAttribute allows several uses, so each attribute adds its own target list
		/// under its own scope.
		/// </summary>
		protected void AddMessageTargets()
		{
			object[] attributes =
			     this.GetType().GetCustomAttributes( typeof( AgentTargetsAttribute ), true );

			if ( attributes != null )
			{
				foreach ( object attribute in attributes )
				{
					foreach ( string target in ( (AgentTargetsAttribute)attribute ).TargetList )
					{
						// Registers the target on the board of the attribute's scope, then records
						// it under that scope for Dispose.
						workingSet.MessageBoard( ( (AgentTargetsAttribute)attribute ).Scope ).TargetCache.AddRunningTarget( target, this );
						( (StringCollection)_ScopeToTargets[( (AgentTargetsAttribute)attribute ).Scope] ).Add( target );

						
						// A target name must also be the name of an instance method of this agent,
						// as InvokeCommand expects. A missing method makes this stage fail after
						// the registration and record above have already been made.
						if ( this.GetType().GetMethod( target, System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.NonPublic ) == null )
						{
							throw new InvalidOperationException( String.Format( Thread.CurrentThread.CurrentCulture, StringTable.GetString( "UnableToFindMessageTargetFormat" ), target ) );
						}
					}
				}
			}
			
		}

		#region IMessageTarget events
		public event EventHandler Disposed;		// from IComponent
		#endregion

		#region IComponent members

		// IComponent: communication with the environment
		[XmlIgnore]
		[DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden )]
		[Browsable( false )]
		public ISite Site
		{
			get { return _site; }
			set	{ _site  = value; }
		}
		#endregion

		#region IDisposable members
		// Sub-classes may implement their own Dispose( bool ) method.
		public void Dispose()
		{
			// Unregisters every recorded target from the board of its scope. It then raises
			// Disposed and finally calls the virtual Dispose(true) hook.
			foreach ( WorkingSetScope scope in _ScopeToTargets.Keys )
			{
				StringCollection targetsForScope = _ScopeToTargets[scope] as StringCollection;
				foreach ( string target in targetsForScope )
				{
					workingSet.MessageBoard(scope).TargetCache.RemoveRunningTarget( target, this );
				}

			}
			
			// Notify possible subscribers.
			if ( Disposed != null )
			{
				Disposed( this, new EventArgs() );
			}
			
			// Suppress finalization.
			Dispose( true );
			GC.SuppressFinalize( this );
		}

		protected virtual void Dispose( bool disposing )
		{
			// Optionally implemented by derived classes.
		}
		#endregion

		#region IMessageTargetWithReturn
		string IMessageTargetWithReturn.ReceiveMessage( string xmlTypeDescriptor, object argument )
		{
			// A null or empty result, which includes every handler that does not return a string,
			// becomes a success response's XML, so the caller gets a response document rather than
			// an empty string.
			string returnValue = InvokeCommand( xmlTypeDescriptor, argument );
			if ( returnValue == null || returnValue.Length == 0 )
			{
				returnValue = new SuccessResponse().Xml; ;
			}
			return returnValue;
		}
		#endregion

		#region private helper methods
		/// <summary>
		/// Reads the message id from the descriptor and looks for an instance method of that name.
		/// The method must take exactly two parameters, the first typed
		/// IMessageTypeDescriptorReader, and is invoked with the descriptor and the argument. A
		/// missing method or a wrong signature yields ErrorResponse XML instead of an exception.
		/// </summary>
		private string InvokeCommand( string xmlTypeDescriptor, object argument )
		{
			IMessageTypeDescriptorReader descriptor = new MessageTypeDescriptorReader( xmlTypeDescriptor );
			string messageID = descriptor.MessageId;
			string returnValue = "";

			MethodInfo methodInfo = this.GetType().GetMethod( messageID, BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic );

			if ( methodInfo != null )
			{
				ParameterInfo[] paramInfos = methodInfo.GetParameters();

				if ( paramInfos.Length != 2 )
				{
					returnValue = new ErrorResponse( messageID, new ArgumentException( StringTable.GetString( "MessagingParamCountMismatch" ), "xmlTypeDescriptor") ).Xml;
				}
				else
				{
					if ( paramInfos.Length == 2 && paramInfos[0].ParameterType != typeof( IMessageTypeDescriptorReader ) )
					{
						returnValue = new ErrorResponse( messageID, new ArgumentException( StringTable.GetString( "MessagingInvalidReaderParam" ), "xmlTypeDescriptor") ).Xml;
					}
					else
					{
						// Only string-returning handlers contribute a result. Any other return
						// value is discarded and the empty string makes ReceiveMessage send
						// success. An exception thrown inside a handler reaches the caller as a
						// TargetInvocationException from Invoke, not as an ErrorResponse.
						if ( methodInfo.ReturnType == typeof( string ) )
						{
							returnValue = (string)methodInfo.Invoke( this, new object[] { descriptor, argument } );
						}
						else
						{
							methodInfo.Invoke( this, new object[] { descriptor, argument } );
						}
					}
				}
			}
			else
			{
				returnValue = new ErrorResponse( messageID, new ArgumentException( StringTable.GetString( "InvalidCommand" ), "xmlTypeDescriptor" ) ).Xml;
			}


			return returnValue;
		}
		#endregion
	}
	#endregion
}
