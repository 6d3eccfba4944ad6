/*
 * Runs an agent's Activate against a working set and does nothing when either argument is null. A
 * failure goes to a StandardExceptionHandler. If the handler reports it as handled, the exception
 * is swallowed. Otherwise a new Exception is thrown with the same message and the original as its
 * inner exception.
 */
using System;
using Sage.Diagnostics;
using Sage.AOF;

namespace Sage.Windows.Forms.CRE.Shared
{
    /// <summary>
    /// AgentActivator.  Can be used to safely invoke a class that implements the IAgent interface.  Any exceptions will be
    /// TRACEd and rethrown.
    /// </summary>
    public class AgentActivator
    {
        public static void Activate(IAgent agent, WorkingSet ws)
        {
            if (agent != null && ws != null)
            {
                try
                {
                    agent.Activate(ws);
                }
                catch( Exception ex )
                {
                    StandardExceptionHandler exHandler = new StandardExceptionHandler();
                    if( !exHandler.HandleException( ex ) )
                    {
                        // Wrapping changes the thrown type to plain Exception, so callers that
                        // catch a specific type must look at InnerException.
                        throw new Exception( ex.Message, ex );
                    }
                }
            }
        }

        public static void Activate(IAgent agent, WorkingSet ws, string caption)
        {
            if (agent != null && ws != null)
            {
                try
                {
                    agent.Activate(ws);
                }
                catch( Exception ex )
                {
                    // This overload differs from the first only in passing the caption to the
                    // handler's constructor.
                    StandardExceptionHandler exHandler = new StandardExceptionHandler(caption);
                    if( !exHandler.HandleException( ex ) )
                    {
                        throw new Exception( ex.Message, ex );
                    }
                }
            }
        }
    }
}
