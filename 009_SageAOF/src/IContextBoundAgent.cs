using System;

namespace Sage.AOF
{   
    /// <summary>
    /// This agent will be bound to a activationContext through the BindToAgentContext method at the designated time
    /// </summary>
    public interface IContextBoundAgent
    {
        /// <summary>
        /// Determines whether the agent can bind to the given context.
        /// </summary>
        /// <param name="context">The context to check</param>
        /// <returns>true if the agent wiull bind to the context, false otherwise</returns>
        bool CanBindToContext(ActivationContext context);

        /// <summary>
        /// Binds the agent to a activationContext.
        /// </summary>
        /// <param name="agent">The agent to bind to </param>
        /// <param name="context">The desrired context to bind to </param>
        void BindToAgentContext(IAgent agent, ActivationContext context);
    }
}
