/*
 * Combinable bit flags: A is 1, B is 2, and AB sets both, giving 3.
 */
using System;

namespace Sage.Data.File {

	[Flags]
	public enum Differences: int {
		A = 1,
		B = 2,
		AB = A | B
	}
}
