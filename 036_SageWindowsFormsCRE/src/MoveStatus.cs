namespace Sage.Windows.Forms.CRE
{
	/// <summary>
	/// Simple movement result data reported back to the hosting form.
	/// </summary>
	internal enum MoveStatus
	{
		/// <summary>
		/// The numeric values are what the hosting form receives, so they must stay fixed.
		/// </summary>
		CompletedSuccessfully = 0,
		CancelledByUser = 1,
        CompletedUnsuccessfully = 2
	}
}
