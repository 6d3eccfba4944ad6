namespace Sage.AOF
{
	/// <summary>
	/// Handler for the activateAgent completed event
	/// </summary>
    public delegate void AgentActivatedEventHandler(object sender, AgentActivatedEventArgs e);
}
