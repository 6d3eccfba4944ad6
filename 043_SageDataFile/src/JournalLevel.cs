/*
 * Values run 0, 1, 2 from Verbose through Detail to Summary.
 */
namespace Sage.Data.File {
	public enum JournalLevel {
		Verbose,
		Detail,
		Summary
	}
}
