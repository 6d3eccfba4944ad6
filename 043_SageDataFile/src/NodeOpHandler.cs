namespace Sage.Data.File {
	/// <summary>
	/// Event source type including methods and properties
	/// that indicate, or can retrieve, the condition that
	/// triggered a handled event.
	/// </summary>
	public delegate void NodeOpHandler (
		object sender,
		NodeOpEventArgs args);
}
