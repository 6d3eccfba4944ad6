/*
 * Defines an exception that only passes its message to the base Exception and adds no fields or
 * behaviour of its own.
 */
namespace Sage.Windows.Forms.AOF
{
	using System;

	internal class GridValidationException: Exception
	{
		//-----------------------------------
		#region Constructor(s) / Destructor
		//-----------------------------------
		public GridValidationException(string message) : base(message)
		{
		}
		#endregion Constructor(s) / Destructor
	}
#pragma warning restore 1591
}
