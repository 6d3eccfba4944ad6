/*
 * Static checks that return quietly when the value passes and otherwise throw
 * ArgumentNullException, ArgumentException or ArgumentOutOfRangeException, with a current-culture
 * message that begins with the owner.
 */
using System;
using System.Globalization;

namespace Sage.Diagnostics
{
	/// <summary>
	/// Argument checks that throw the standard argument exceptions, naming the argument and the
	/// type that checked it.
	/// </summary>
	public sealed class ArgumentValidator
	{
		private ArgumentValidator() {}

		public static void ValidateNonNullReference(object value, string name, string owner)
		{
			if (value == null)
			{
				throw new ArgumentNullException(name, Format("{0}: {1} must not be null.", owner, name));
			}
		}

		public static void ValidateNonEmptyString(string value, string name, string owner)
		{
			ValidateNonNullReference(value, name, owner);
			// Null is checked first, so a null string gets ArgumentNullException rather than the
			// empty-string ArgumentException.
			if (value.Length == 0)
			{
				throw new ArgumentException(Format("{0}: {1} must not be empty.", owner, name), name);
			}
		}

		public static void ValidateMinIntegerValue(int value, string name, string owner, int minimum)
		{
			// The minimum itself passes: with minimum 0, a value of 0 is accepted and -1 throws.
			if (value < minimum)
			{
				throw new ArgumentOutOfRangeException(name, value, Format("{0}: {1} must be at least {2}.", owner, name, minimum));
			}
		}

		private static string Format(string format, params object[] args)
		{
			return string.Format(CultureInfo.CurrentCulture, format, args);
		}
	}
}
