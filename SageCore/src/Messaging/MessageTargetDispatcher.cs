/*
 * Registers methods of an object as board targets and removes those registrations together. Each
 * registration wraps the found method in a DelegateTarget, adds it to the board's target cache and
 * keeps it in _registered. UnRegisterAll walks that list to remove each wrapper from the cache
 * under its own message id.
 */
using System;
using System.Collections;
using System.Reflection;

namespace Sage.Messaging
{
	/// <summary>
	/// Registers methods of an object as targets of a board: a message with a registered id calls
	/// target.method(string xmlTypeDescriptor, object argument) (public or not) and answers with a
	/// SuccessResponse.
	/// </summary>
	public class MessageTargetDispatcher
	{
		private readonly IMessageBoard _board;
		private readonly ArrayList _registered = new ArrayList();

		public MessageTargetDispatcher(IMessageBoard board)
		{
			Sage.Diagnostics.ArgumentValidator.ValidateNonNullReference(board, "board", GetType().Name);
			_board = board;
		}

		public void RegisterMessageTargetDelegate(string messageId, object target, string methodName)
		{
			Sage.Diagnostics.ArgumentValidator.ValidateNonEmptyString(messageId, "messageId", GetType().Name);
			Sage.Diagnostics.ArgumentValidator.ValidateNonNullReference(target, "target", GetType().Name);
			// Searches instance methods only, public or not, that take (string, object).
			MethodInfo method = target.GetType().GetMethod(methodName, BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic,
				null, new Type[] { typeof(string), typeof(object) }, null);
			if (method == null)
			{
				throw new ArgumentException(string.Format("{0} has no method {1}(string, object).", target.GetType().FullName, methodName), "methodName");
			}
			DelegateTarget delegateTarget = new DelegateTarget(messageId, target, method);
			_board.TargetCache.AddRunningTarget(messageId, delegateTarget);
			// A new wrapper is made per call, so registering the same method twice adds two
			// targets, and one message then calls the method twice.
			_registered.Add(delegateTarget);
		}

		public void UnRegisterAll()
		{
			foreach (DelegateTarget target in _registered)
			{
				_board.TargetCache.RemoveRunningTarget(target.MessageId, target);
			}
			_registered.Clear();
		}

		private sealed class DelegateTarget : IMessageTargetWithReturn
		{
			internal readonly string MessageId;
			private readonly object _target;
			private readonly MethodInfo _method;

			internal DelegateTarget(string messageId, object target, MethodInfo method)
			{
				MessageId = messageId;
				_target = target;
				_method = method;
			}

			public string ReceiveMessage(string xmlTypeDescriptor, object argument)
			{
				// The method's return value is dropped. If the method throws, Invoke wraps the
				// exception in TargetInvocationException, which SendMessage unwraps into an
				// ErrorResponse.
				_method.Invoke(_target, new object[] { xmlTypeDescriptor, argument });
				return new SuccessResponse(MessageId).Xml;
			}
		}
	}
}
