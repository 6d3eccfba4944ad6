/*
 * Combinable condition flags; AllResolved is zero, so no bit is set.
 */
using System;

namespace Sage.Data.File {

	[Flags]
	public enum OpConditions: int {
		AllResolved		= 0x0000,
		Scan			= 0x0001,
		InUse			= 0x0002,
		Overwrite		= 0x0004,
		CorruptData		= 0x0008,
		FreeSpace		= 0x0010,
		Exception		= 0x8000,
	}
}
