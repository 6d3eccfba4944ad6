namespace Sage.Data.CRE.Transactional
{
	/// <summary>
	/// Error codes of TSMarshalDataException and of the engine's file statuses; where the engine's
	/// stand-in has a status of the same meaning the code equals it.
	/// </summary>
	public enum tsErrorCodes
	{
		NO_ERROR = tsdb.Engine.OK,
		FILE_MISSING = tsdb.Engine.FILE_MISSING,
		TS_ERRORCODE_LOCKTIMEOUT = tsdb.Engine.RECORD_LOCKED,
		FILE_LOCKED = 1001,
		FILE_BAD,
		WRONG_FILE_VERSION,
		NO_FILE_ACCESS,
		KErr_Connection_NotFound,
		KErr_Connection_LostUnhandled,
		TS_ERRORCODE_DEADLOCK,
		sqlERROR_SECURE,
		sqlERROR_INSFMEM,
	}
}
