/*
 * Declares a handler signature that receives a WorkerEventArgs.
 */
namespace Sage.Business.Shared
{
    public delegate void WorkerDelegate(object sender, WorkerEventArgs args);
}
