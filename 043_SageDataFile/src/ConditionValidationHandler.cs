namespace Sage.Data.File {
	/// <summary>
	/// Event source type including methods and properties
	/// that indicate, or can retrieve, the condition that
	/// triggered a handled event and the status of the
	/// underlying file system node that triggered the original event.
	/// </summary>
	public delegate void ConditionValidationHandler(
		object sender,
		ConditionValidationEventArgs args
		);
}
