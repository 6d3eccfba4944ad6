using System;
using System.Reflection;
using System.Text;
using System.Threading;
using Sage.Messaging;

namespace TS.MessageBoard
{
	/// <summary>
	/// In-process message board: a message goes to each running target registered for its id.
	/// </summary>
	public class LocalMessageBoard : IMessageBoard
	{
		private readonly TargetCache _targetCache = new TargetCache();

		public ITargetCache TargetCache
		{
			get { return _targetCache; }
		}

		/// <summary>
		/// Returns &lt;MessageResponses&gt; holding each target's response; a target that throws
		/// answers with an ErrorResponse.
		/// </summary>
		public string SendMessage(string xmlTypeDescriptor, object argument)
		{
			string messageId = new MessageTypeDescriptorReader(xmlTypeDescriptor).MessageId;
			StringBuilder responses = new StringBuilder("<MessageResponses>");
			foreach (object target in _targetCache.GetRunningTargets(messageId))
			{
				IMessageTargetWithReturn withReturn = target as IMessageTargetWithReturn;
				if (withReturn == null)
				{
					continue;
				}
				try
				{
					responses.Append(withReturn.ReceiveMessage(xmlTypeDescriptor, argument));
				}
				catch (Exception e)
				{
					Exception error = e is TargetInvocationException && e.InnerException != null ? e.InnerException : e;
					Sage.Diagnostics.EventLogger.LogException(error);
					responses.Append(new ErrorResponse(messageId, error).Xml);
				}
			}
			responses.Append("</MessageResponses>");
			return responses.ToString();
		}

		public void PostMessage(string xmlTypeDescriptor, object argument, MessageResponseHandler callback)
		{
			// A bad descriptor throws here, to the poster, and not later on another thread.
			new MessageTypeDescriptorReader(xmlTypeDescriptor);
			SendOrPostCallback send = delegate(object state)
			{
				string responses = SendMessage(xmlTypeDescriptor, argument);
				if (callback != null)
				{
					callback(responses);
				}
			};

			SynchronizationContext context = SynchronizationContext.Current;
			if (context != null)
			{
				context.Post(send, null);
			}
			else
			{
				ThreadPool.QueueUserWorkItem(new WaitCallback(send));
			}
		}
	}
}
