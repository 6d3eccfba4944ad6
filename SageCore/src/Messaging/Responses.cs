using System;
using System.Collections;
using System.Xml;

namespace Sage.Messaging
{
	/// <summary>
	/// A named value returned with a success response.
	/// </summary>
	public interface IReturnParam
	{
		string Name { get; }
		string Value { get; }
	}

	/// <summary>
	/// A target's answer that it handled the message.
	/// </summary>
	public interface ISuccessResponse
	{
		ReturnParamCollection ReturnParams { get; }
	}

	/// <summary>
	/// A named value returned with a success response.
	/// </summary>
	public class ReturnParam : IReturnParam
	{
		private readonly string _name;
		private readonly string _value;
		private readonly string _type;

		public ReturnParam(string name, string value, string type)
		{
			Sage.Diagnostics.ArgumentValidator.ValidateNonEmptyString(name, "name", "ReturnParam");
			_name = name;
			_value = value;
			_type = type;
		}

		public string Name { get { return _name; } }
		public string Value { get { return _value; } }
		public string Type { get { return _type; } }
	}

	/// <summary>
	/// The return parameters of a success response.
	/// </summary>
	public class ReturnParamCollection : IEnumerable
	{
		private readonly ArrayList _params = new ArrayList();

		public void Add(ReturnParam param)
		{
			_params.Add(param);
		}

		public int Count { get { return _params.Count; } }

		/// <summary>
		/// The first parameter of that name, or null.
		/// </summary>
		public ReturnParam Find(string name)
		{
			foreach (ReturnParam param in _params)
			{
				if (param.Name == name)
				{
					return param;
				}
			}
			return null;
		}

		public IEnumerator GetEnumerator() { return _params.GetEnumerator(); }
	}

	/// <summary>
	/// A target's answer that it handled the message, with any return parameters.
	/// Xml: &lt;SuccessResponse MessageId="id"&gt;&lt;ReturnParam Name="n" Type="t"&gt;value&lt;/ReturnParam&gt;&lt;/SuccessResponse&gt;.
	/// </summary>
	public class SuccessResponse : ISuccessResponse
	{
		private readonly string _messageId;
		private readonly ReturnParamCollection _returnParams = new ReturnParamCollection();

		public SuccessResponse() : this(string.Empty) {}

		public SuccessResponse(string messageId)
		{
			_messageId = messageId != null ? messageId : string.Empty;
		}

		internal SuccessResponse(XmlElement element) : this(element.GetAttribute("MessageId"))
		{
			foreach (XmlElement param in element.SelectNodes("ReturnParam"))
			{
				_returnParams.Add(new ReturnParam(param.GetAttribute("Name"), param.InnerText, param.GetAttribute("Type")));
			}
		}

		public string MessageId { get { return _messageId; } }

		public ReturnParamCollection ReturnParams { get { return _returnParams; } }

		public string Xml
		{
			get
			{
				XmlDocument doc = new XmlDocument();
				XmlElement root = doc.CreateElement("SuccessResponse");
				root.SetAttribute("MessageId", _messageId);
				foreach (ReturnParam param in _returnParams)
				{
					XmlElement element = doc.CreateElement("ReturnParam");
					element.SetAttribute("Name", param.Name);
					element.SetAttribute("Type", param.Type != null ? param.Type : string.Empty);
					element.InnerText = param.Value != null ? param.Value : string.Empty;
					root.AppendChild(element);
				}
				doc.AppendChild(root);
				return doc.OuterXml;
			}
		}
	}

	/// <summary>
	/// A target's answer that handling the message failed.
	/// Xml: &lt;ErrorResponse MessageId="id" ExceptionType="type"&gt;message&lt;/ErrorResponse&gt;.
	/// </summary>
	public class ErrorResponse
	{
		private readonly string _messageId;
		private readonly Exception _error;

		public ErrorResponse(string messageId, Exception error)
		{
			Sage.Diagnostics.ArgumentValidator.ValidateNonNullReference(error, "error", "ErrorResponse");
			_messageId = messageId != null ? messageId : string.Empty;
			_error = error;
		}

		public string Xml
		{
			get
			{
				XmlDocument doc = new XmlDocument();
				XmlElement root = doc.CreateElement("ErrorResponse");
				root.SetAttribute("MessageId", _messageId);
				root.SetAttribute("ExceptionType", _error.GetType().FullName);
				root.InnerText = _error.Message;
				doc.AppendChild(root);
				return doc.OuterXml;
			}
		}
	}

	/// <summary>
	/// The success responses of a MessageResponseCollection.
	/// </summary>
	public class SuccessResponseCollection : IEnumerable
	{
		private readonly ArrayList _responses = new ArrayList();

		internal void Add(SuccessResponse response) { _responses.Add(response); }

		public int Count { get { return _responses.Count; } }

		public SuccessResponse Item(int index) { return (SuccessResponse)_responses[index]; }

		/// <summary>
		/// The first success for that message id, or null.
		/// </summary>
		public SuccessResponse Find(string messageId)
		{
			foreach (SuccessResponse response in _responses)
			{
				if (response.MessageId == messageId)
				{
					return response;
				}
			}
			return null;
		}

		public IEnumerator GetEnumerator() { return _responses.GetEnumerator(); }
	}

	/// <summary>
	/// Reads the responses a board returns for a message (any SuccessResponse elements in the XML).
	/// </summary>
	public class MessageResponseCollection
	{
		private readonly SuccessResponseCollection _successes = new SuccessResponseCollection();

		public MessageResponseCollection(string responsesXml)
		{
			Sage.Diagnostics.ArgumentValidator.ValidateNonEmptyString(responsesXml, "responsesXml", "MessageResponseCollection");
			XmlDocument doc = new XmlDocument();
			doc.XmlResolver = null;
			doc.LoadXml(responsesXml);
			foreach (XmlElement element in doc.SelectNodes("//SuccessResponse"))
			{
				_successes.Add(new SuccessResponse(element));
			}
		}

		public int SuccessCount { get { return _successes.Count; } }

		public SuccessResponseCollection Successes { get { return _successes; } }
	}
}
