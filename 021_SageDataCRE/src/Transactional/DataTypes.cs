/*
 * Enumerations for connection and cursor state, cursor open modes, and filter connectors and
 * operators; most add alias names that reuse existing values.
 */
using System;

namespace Sage.Data.CRE.Transactional {
	//-- Enumerations
	#region ConnectState
	public enum ConnectState	{
		Open,
		Closed,
	}//public enum ConnectState
	#endregion ConnectState

	#region CursorMode
	[Flags()]
	public enum CursorMode	{
		/// <summary>
		/// ReadOnly and DenyNone are both 0, so they cannot be tested as bits; ReadWrite|DenyWrite
		/// gives 0x0003, and a mode is read-only when bit 0x0001 is clear.
		/// </summary>
		ReadOnly	= 0x0000,
		ReadWrite	= 0x0001,
		DenyNone	= 0x0000,
		DenyWrite	= 0x0002,
		DenyAll		= 0x0004,
		Compatible	= 0x0008,
		New			= 0x0010,
		Idle		= 0x0020,
		Read		= ReadOnly,
		Write		= ReadWrite,
	}//public enum CursorMode
	#endregion CursorMode

	#region CursorState
	public enum CursorState {
		Open,
		Broken,
		Closed,
		CatalogOpened = Open, CatalogOpenedBroken = Broken, CatalogOpenedClosed = Closed,
	}//public enum CursorState
	#endregion CursorState

	#region FilterConnector
	public enum FilterConnector {
		NONE = 0,
		AND  = 1,
		OR   = 2,
		And = AND, Or = OR
	}//public enum FilterConnector
	#endregion FilterConnector

	#region FilterCompareOperator
	public enum FilterCompareOperator {
		EQ		= 0,
		NE		= 1,
		GT		= 2,
		GE		= 3,
		LT		= 4,
		LE		= 5,
		LIKE	= 6,
		NOTLIKE = 7,
		EQUAL = EQ, NEQUAL = NE, GTHAN = GT, GTHANEQUAL = GE, LTHAN = LT, LTHANEQUAL = LE,
		Equal = EQ, NotEqual = NE, GreaterThan = GT, GreaterThanEqual = GE, LessThan = LT, LessThanEqual = LE, Like = LIKE,
		/// <summary>
		/// BetweenBounds shares 0 with EQ, so the two cannot be told apart once stored.
		/// </summary>
		BetweenBounds = EQ, GreaterOrEqual = GE, LessOrEqual = LE, NotLike = NOTLIKE
	}//public enum FilterCompareOperator
	#endregion FilterCompareOperator
}//namespace Sage.Data.CRE.Transactional
