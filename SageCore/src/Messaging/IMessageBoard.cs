using System;

namespace Sage.Messaging
{
	/// <summary>
	/// Called with the collected responses of a posted message.
	/// </summary>
	public delegate void MessageResponseHandler(string responsesXml);

	/// <summary>
	/// A board that hands messages to the targets registered for their message id.
	/// </summary>
	public interface IMessageBoard
	{
		/// <summary>
		/// The running targets, keyed by message id.
		/// </summary>
		ITargetCache TargetCache { get; }

		/// <summary>
		/// Delivers the message to every target registered for its id, in the order they were
		/// added, and returns their responses as MessageResponses XML (see MessageResponseCollection).
		/// </summary>
		string SendMessage(string xmlTypeDescriptor, object argument);

		/// <summary>
		/// Delivers the message later (on the poster's synchronization context when it has one,
		/// otherwise on a pool thread) and hands the responses to the callback, when given.
		/// </summary>
		void PostMessage(string xmlTypeDescriptor, object argument, MessageResponseHandler callback);
	}

	/// <summary>
	/// The targets that are running, per message id.
	/// </summary>
	public interface ITargetCache
	{
		void AddRunningTarget(string messageId, object target);
		void RemoveRunningTarget(string messageId, object target);
	}

	/// <summary>
	/// A message target that answers with response XML.
	/// </summary>
	public interface IMessageTargetWithReturn
	{
		string ReceiveMessage(string xmlTypeDescriptor, object argument);
	}
}
