using Sage.Messaging;

namespace Sage.AOF
{
	/// <summary>
    /// Handler for the ActivationError event.  Used when the agent throws
    /// an error while performing the activate method
	/// </summary>
    public delegate void OnActivateErrorEventHandler(object sender, OnAgentErrorEventArgs e);
}
