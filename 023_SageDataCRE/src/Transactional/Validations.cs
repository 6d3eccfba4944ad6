/*
 * Static guard methods that return when a connection, cursor or index is in the state an operation
 * needs, and throw otherwise.
 */
using System;

namespace Sage.Data.CRE.Transactional
{
	internal sealed class Validations
	{
		private Validations()
		{
		}

		public static void ClosedConnectState(ConnectState state)
		{
			switch (state)
			{
				case ConnectState.Closed:
					return;
				case ConnectState.Open:
					throw new InvalidOperationException("Operation is not valid when connection state is open.");
				default:
					// A value outside the known enum members is reported as a bad argument rather
					// than a wrong state.
					throw new ArgumentException("ConnectState is not valid.", "state");
			}
		}

		public static void OpenConnectState(ConnectState state)
		{
			switch (state)
			{
				case ConnectState.Open:
					return;
				case ConnectState.Closed:
					throw new InvalidOperationException("Operation is not valid when connection state is closed.");
				default:
					throw new ArgumentException("ConnectState is not valid.", "state");
			}
		}

		public static void OpenCursorState(CursorState state)
		{
			switch (state)
			{
				case CursorState.Open:
					return;
				case CursorState.Closed:
					throw new InvalidOperationException("Operation is not valid when cursor state is closed.");
				// A broken cursor is rejected like a closed one, with its own message.
				case CursorState.Broken:
					throw new InvalidOperationException("Operation is not valid when cursor state is broken.");
				default:
					throw new ArgumentException("CursorState is not valid.", "state");
			}
		}

		public static void NoKeyNotAllowed(int indexNum)
		{
			// Rejects only the NoKey index number; every other number passes.
			if (indexNum == StandardConsts.Indexes.NoKey_Num) throw new InvalidOperationException("Operation is not valid with NoKey index.");
		}
	}
}
