using System;
using System.Collections;
using System.Collections.Specialized;
using System.Xml;

namespace Sage.Messaging
{
	/// <summary>
	/// Describes a message by its id, named parameters and extended XML (another message nests in
	/// it as an envelope); its Xml is what boards and targets pass around:
	/// &lt;MessageTypeDescriptor MessageId="id"&gt;&lt;Param Name="n"&gt;value&lt;/Param&gt;
	/// &lt;ExtendedXml&gt;xml&lt;/ExtendedXml&gt;&lt;/MessageTypeDescriptor&gt;.
	/// </summary>
	public class MessageTypeDescriptor
	{
		private readonly string _messageId;
		private readonly ListDictionary _params = new ListDictionary();
		private string _extendedXml;

		public MessageTypeDescriptor(string messageId)
		{
			Sage.Diagnostics.ArgumentValidator.ValidateNonEmptyString(messageId, "messageId", "MessageTypeDescriptor");
			_messageId = messageId;
		}

		public string ExtendedXml
		{
			get { return _extendedXml; }
			set { _extendedXml = value; }
		}

		public string this[string name]
		{
			get { return (string)_params[name]; }
			set { _params[name] = value; }
		}

		public string Xml
		{
			get
			{
				XmlDocument doc = new XmlDocument();
				XmlElement root = doc.CreateElement("MessageTypeDescriptor");
				root.SetAttribute("MessageId", _messageId);
				doc.AppendChild(root);
				foreach (DictionaryEntry param in _params)
				{
					XmlElement element = doc.CreateElement("Param");
					element.SetAttribute("Name", (string)param.Key);
					element.InnerText = (string)param.Value;
					root.AppendChild(element);
				}
				if (_extendedXml != null)
				{
					root.AppendChild(doc.CreateElement("ExtendedXml")).InnerXml = _extendedXml;
				}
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

		/// <summary>
		/// The nested XML, or null when there is none.
		/// </summary>
		string ExtendedXml { get; }

		/// <summary>
		/// The descriptor's XML as it was read.
		/// </summary>
		string Xml { get; }
	}

	/// <summary>
	/// Reads the Xml of a MessageTypeDescriptor.
	/// </summary>
	public class MessageTypeDescriptorReader : IMessageTypeDescriptorReader
	{
		private readonly string _messageId;
		private readonly XmlElement _root;
		private readonly string _xml;

		public MessageTypeDescriptorReader(string xmlTypeDescriptor)
		{
			_xml = xmlTypeDescriptor;
			Sage.Diagnostics.ArgumentValidator.ValidateNonEmptyString(xmlTypeDescriptor, "xmlTypeDescriptor", "MessageTypeDescriptorReader");
			XmlDocument doc = new XmlDocument();
			doc.XmlResolver = null;
			doc.LoadXml(xmlTypeDescriptor);
			_root = doc.DocumentElement;
			_messageId = _root.GetAttribute("MessageId");
			if (_messageId.Length == 0)
			{
				throw new ArgumentException("The message type descriptor has no MessageId.", "xmlTypeDescriptor");
			}
		}

		public string MessageId
		{
			get { return _messageId; }
		}

		public string Xml
		{
			get { return _xml; }
		}

		/// <summary>
		/// The parameter's value, or null when there is none of that name.
		/// </summary>
		public string this[string name]
		{
			get
			{
				foreach (XmlElement param in _root.SelectNodes("Param"))
				{
					if (param.GetAttribute("Name") == name)
					{
						return param.InnerText;
					}
				}
				return null;
			}
		}

		/// <summary>
		/// The nested XML, or null when there is none.
		/// </summary>
		public string ExtendedXml
		{
			get
			{
				XmlNode extended = _root.SelectSingleNode("ExtendedXml");
				return extended != null ? extended.InnerXml : null;
			}
		}
	}
}
