using System;
using System.Runtime.InteropServices;

namespace Sage.Data.CRE.Transactional
{
	/// <summary>
	/// The native engine's globals as this layer calls them: the store calls are inherited from
	/// the engine's stand-in (stubs/tsdb); the status helpers are here, as they throw this
	/// assembly's TSMarshalDataException.
	/// </summary>
	internal class Module : tsdb.Engine
	{
		/// <summary>
		/// True for status 0.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool Succeeded(int status)
		{
			return status == OK;
		}

		/// <summary>
		/// Status 0 gives true; key-not-found and end-of-file give false, as does an invalid key
		/// unless throwExceptionOnInvalidKey; any other status throws.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool CheckStatus(int status, short dupKey, [MarshalAs(UnmanagedType.U1)] bool throwExceptionOnInvalidKey, string operation, string description)
		{
			if (status == OK)
				return true;
			if (status == KEY_NOT_FOUND || status == END_OF_FILE || (status == INVALID_KEY && !throwExceptionOnInvalidKey))
				return false;
			string reason = String.Format("Data engine status {0}", status);
			if (status == DUPLICATE_KEY)
				reason = String.Format("Duplicate value for key {0}", dupKey);
			throw new TSMarshalDataException((short)status, operation, reason, description, (tsErrorCodes)status);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public static bool CheckShortStatus(int status, short dupKey, [MarshalAs(UnmanagedType.U1)] bool throwExceptionOnInvalidKey, string operation, string description)
		{
			return CheckStatus((short)status, dupKey, throwExceptionOnInvalidKey, operation, description);
		}
	}
}
