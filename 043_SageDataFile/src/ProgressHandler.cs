namespace Sage.Data.File {
	/// <summary>
	/// Event source type including methods and properties
	/// that indicate, or can retrieve, the condition that
	/// triggered a handled event.
	/// </summary>
	public delegate void ProgressHandler(
		object sender,
		ProgressEventArgs args);
}
