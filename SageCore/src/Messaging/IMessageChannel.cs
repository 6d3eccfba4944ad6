using System;

namespace Sage.Messaging
{
	/// <summary>
	/// A message board reached across processes: messages go in as descriptor XML with an
	/// argument, responses come back as MessageResponses XML.
	/// </summary>
	public interface IMessageChannel
	{
		string SendMessage(string xmlTypeDescriptor, object argument);

		void PostMessage(string xmlTypeDescriptor, object argument, IPostMessageReturn messageResponseSink);
	}

	/// <summary>
	/// Receives the responses of a posted message.
	/// </summary>
	public interface IPostMessageReturn
	{
		void PostMessageReturn(string responsesXml);
	}

	/// <summary>
	/// A message target that answers nothing.
	/// </summary>
	public interface IMessageTarget
	{
	}
}
