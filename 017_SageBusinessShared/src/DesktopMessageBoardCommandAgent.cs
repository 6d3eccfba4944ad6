using Sage.Messaging;
using Sage.AOF;
using Sage.Diagnostics;

namespace Sage.Business.Shared
{
	/// <summary>
	/// Agent capable of posting a message to a local board
	/// </summary>
	public class DesktopMessageBoardCommandAgent : Agent
	{
		/// <summary>
		/// Enumeration representing messaging verbs in message boards
		/// </summary>
		public enum MessagingProtocols
		{
			/// <summary>
			/// Post message
			/// </summary>
			POST_MESSAGE,
			/// <summary>
			/// Send message
			/// </summary>
			SEND_MESSAGE 
		}

		/// <summary>
		/// Constant representing a channel for event messages that should be delivered
		/// through the 'bus' to other participants.
		/// </summary>
		public const string EVENT_CHANNEL = "EVENT"; // Channel where events are fanned out

		/// <summary>
		/// Constructor
		/// </summary>
		public DesktopMessageBoardCommandAgent()
		{
		}

		/// <summary>
		/// Posts a message in the local client when activated
		/// </summary>
		protected override void OnActivate()
		{
			// Both the board name and the message must be non-empty before a board is looked up.
			ArgumentValidator.ValidateNonEmptyString(MessageBoardName, "MessageBoardName", GetType().ToString());
			ArgumentValidator.ValidateNonEmptyString(Message, "Message", GetType().ToString());
			IMessageBoard messageBoard = this.MessageBoardProvider.GetMessageBoard(this.MessageBoardName) as IMessageBoard;
			// If no board of this name exists, or it is not an IMessageBoard, nothing is posted
			// and no error is raised.
			if (messageBoard != null)
			{
				switch (this.MessagingProtocol)
				{
					case MessagingProtocols.POST_MESSAGE:
						messageBoard.PostMessage(Message, null, null);
						break;
					case MessagingProtocols.SEND_MESSAGE:
					// Any value other than POST_MESSAGE, including one outside the enum, is sent
					// with SendMessage.
					default:
						messageBoard.SendMessage(Message, null);
						break;
				}
			}
		}

		/// <summary>
		/// The local message board provider
		/// </summary>
		private MessageBoardProvider MessageBoardProvider
		{
			get 
			{
				// One provider is created on first use and reused for this agent's lifetime.
				if (this._provider == null)
				{
					this._provider = new MessageBoardProvider();
				}
				return this._provider;
			}
		}

		/// <summary>
		/// Property representing what message to post on the message board.
		/// </summary>
		public string Message
		{
			get { return this._message; }
			set { this._message = value; }
		}

		/// <summary>
		/// Gets or sets the name of the desktop message board to which to post the message
		/// </summary>
		public string MessageBoardName
		{
			get { return this._messageBoardName; }
			set { this._messageBoardName = value; }
		}

		/// <summary>
		/// Gets or sets the messaging protocol used in posting the message
		/// </summary>
		public MessagingProtocols MessagingProtocol
		{
			get { return this._messagingProtocol; }
			set { this._messagingProtocol = value; }
		}

		/// <summary>
		/// Reference to the local message board provider
		/// </summary>
		private MessageBoardProvider _provider;
		/// <summary>
		/// The message which should be posted
		/// </summary>
		private string _message;
		/// <summary>
		/// The name of the local board
		/// </summary>
		private string _messageBoardName;
		/// <summary>
		/// Messaging protocol to use in posting a message
		/// </summary>
		private MessagingProtocols _messagingProtocol = MessagingProtocols.POST_MESSAGE;
	}
}
