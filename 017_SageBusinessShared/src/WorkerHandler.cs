/*
 * Declares a handler signature for events that pass a WorkerHandlerEventArgs.
 */
namespace Sage.Business.Shared
{
    public delegate void WorkerHandler(object sender, WorkerHandlerEventArgs args);
}
