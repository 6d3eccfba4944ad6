using System;

namespace Sage.AOF
{
    /// <summary>
    /// Describes when a activationContext should be bound to a domain
    /// </summary>
    public enum ActivationContext
    {
        /// <summary>
        /// Each value names a point in the activation sequence at which an agent can be bound.
        /// </summary>
        BeforeActivate,
        AfterActivate,
        OnActivationError,
    }
}
