using TS.MessageBoard;

namespace Sage.Messaging
{
	/// <summary>
	/// Makes message boards.
	/// </summary>
	public sealed class MessageBoardFactory
	{
		private MessageBoardFactory() {}

		/// <summary>
		/// Makes a new, empty in-process board.
		/// </summary>
		public static IMessageBoard Make()
		{
			return new LocalMessageBoard();
		}
	}
}
