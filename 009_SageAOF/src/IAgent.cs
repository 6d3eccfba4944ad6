using System;

namespace Sage.AOF
{	
	/// <summary>
    /// Abstraction of an IAgent.  An agent is a unit of IWork that generally contains a small IWork peice that 
    /// is steppable.  Agents minimally support getting constructed from an IAgentFactory, and initial definition 
    /// and activation.
	/// </summary>
    public interface IAgent
    {
        /// <summary>
        /// Prepares and activates the agent
        /// </summary>
        /// <param name="workingSet">The WorkingSet to use as context</param>        
        void Activate(WorkingSet workingSet);

        /// <summary>
        /// Notification event that is fired when AcitvateAgent is called, before the declaration and activation phase
        /// Returned event arguments allow you to inspect the values being passed to Declare and to cancel the 
        /// activation process
        /// </summary>        
        event ActivatingAgentEventHandler Activating;
        
        /// <summary>
        /// Notification event that is fired after the AcitvateAgent call is completed
		/// Returned event arguments allow you to inspect the post activation ducumennation xml and cancel the 
        /// process
        /// </summary>        
        event AgentActivatedEventHandler Activated;

        /// <summary>
		/// Notification event that is fired after the ActivateAgent call causes an error.
		/// This is your only notification mechanism of something going wrong
        /// </summary>        
        event OnActivateErrorEventHandler ActivationError;
    }
    
	/// <summary>
	/// Since AOF is designed around ProgId strings to get agents, this is an abstraction for an object that can return an
    /// agent.  In general agent factories are used to create other objects or often agents.
	/// </summary>
    public interface IAgentFactory
    {     
        /// <summary>
        /// Gets an agent from the factory
        /// </summary>
		/// <param name="agentId">Progid to get</param>
		/// <returns>A constructed agent</returns>
        IAgent GetAgent(String agentId);
    }    
}
