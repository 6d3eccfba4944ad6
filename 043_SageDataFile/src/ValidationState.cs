/*
 * A plain enum, not flags: NotValidated 0, PartiallyValidated 1, Validated 2.
 */
namespace Sage.Data.File {
	public enum ValidationState  : int {
		NotValidated		= 0x0000,
		PartiallyValidated	= 0x0001,
		Validated			= 0x0002
	}
}
