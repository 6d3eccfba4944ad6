namespace Sage.AOF
{
	/// <summary>
	/// Handler for the Activate Agent preparing event
	/// </summary>
	public delegate void ActivatingAgentEventHandler(object sender, ActivatingAgentEventArgs e);
}
