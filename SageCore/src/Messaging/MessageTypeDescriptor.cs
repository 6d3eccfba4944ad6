using System;
using System.Xml;

namespace Sage.Messaging
{
	/// <summary>
	/// Describes a message by its id; its Xml is what boards and targets pass around:
	/// &lt;MessageTypeDescriptor MessageId="id"/&gt;.
	/// </summary>
	public class MessageTypeDescriptor
	{
		private readonly string _messageId;

		public MessageTypeDescriptor(string messageId)
		{
			Sage.Diagnostics.ArgumentValidator.ValidateNonEmptyString(messageId, "messageId", "MessageTypeDescriptor");
			_messageId = messageId;
		}

		public string Xml
		{
			get
			{
				XmlDocument doc = new XmlDocument();
				XmlElement root = doc.CreateElement("MessageTypeDescriptor");
				root.SetAttribute("MessageId", _messageId);
				doc.AppendChild(root);
				return doc.OuterXml;
			}
		}
	}

	/// <summary>
	/// Read access to a message type descriptor.
	/// </summary>
	public interface IMessageTypeDescriptorReader
	{
		string MessageId { get; }
	}

	/// <summary>
	/// Reads the Xml of a MessageTypeDescriptor.
	/// </summary>
	public class MessageTypeDescriptorReader : IMessageTypeDescriptorReader
	{
		private readonly string _messageId;

		public MessageTypeDescriptorReader(string xmlTypeDescriptor)
		{
			Sage.Diagnostics.ArgumentValidator.ValidateNonEmptyString(xmlTypeDescriptor, "xmlTypeDescriptor", "MessageTypeDescriptorReader");
			XmlDocument doc = new XmlDocument();
			doc.XmlResolver = null;
			doc.LoadXml(xmlTypeDescriptor);
			_messageId = doc.DocumentElement.GetAttribute("MessageId");
			if (_messageId.Length == 0)
			{
				throw new ArgumentException("The message type descriptor has no MessageId.", "xmlTypeDescriptor");
			}
		}

		public string MessageId
		{
			get { return _messageId; }
		}
	}
}
