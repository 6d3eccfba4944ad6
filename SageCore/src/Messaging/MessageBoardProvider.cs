using System;
using System.Collections;

namespace Sage.Messaging
{
	/// <summary>
	/// Hands out message boards by channel name (e.g. "EVENT").
	/// </summary>
	public interface IMessageBoardProvider
	{
		IMessageBoard GetMessageBoard(string channel);
	}

	/// <summary>
	/// A board that stands for another one (a board of another process); HasInnerMessageBoard
	/// tells whether it is connected to it.
	/// </summary>
	public interface IMessageBoardProxy
	{
		bool HasInnerMessageBoard { get; }
	}

	/// <summary>
	/// The named boards of this process: one in-process board per channel name, made on first use
	/// and shared by every provider.
	/// </summary>
	public class MessageBoardProvider : IMessageBoardProvider
	{
		private static readonly Hashtable _boards = new Hashtable();

		public IMessageBoard GetMessageBoard(string channel)
		{
			Sage.Diagnostics.ArgumentValidator.ValidateNonEmptyString(channel, "channel", GetType().Name);
			lock (_boards)
			{
				IMessageBoard board = (IMessageBoard)_boards[channel];
				if (board == null)
				{
					board = MessageBoardFactory.Make();
					_boards[channel] = board;
				}
				return board;
			}
		}
	}

	/// <summary>
	/// The provider of the boards a desktop component requires; in this process, the named boards
	/// of MessageBoardProvider.
	/// </summary>
	public class RequiredMessageBoardProvider : MessageBoardProvider
	{
	}
}
