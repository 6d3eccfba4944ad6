using System.Threading;
using Sage.Threading;

namespace Sage.Data.File
{
  /// <summary>
  /// ValidationThreadManager is a thread manager specialized for validation operations.
  /// </summary>
  public class ValidationThreadManager : ThreadManager
  {
    /// <summary>
    /// Create a ValidationThreadManager.
    /// </summary>
    /// <param name="operation">The Operation to thread.</param>
    public ValidationThreadManager(Operation operation) : base(operation)
    {
    }

    /// <summary>
    /// Create a thread on the operation's Validate method
    /// </summary>
    /// <param name="operation">The Operation to thread.</param>
    protected override void CreateThread(object operation)
    {
      // The thread runs Validate instead of the operation's main work. It is only created here,
      // not started.
      _thread          = new Thread(new ThreadStart(((Operation)operation).Validate));
      _thread.Name     = "OperationValidation";
      // A background thread does not keep the process alive at exit.
      _thread.IsBackground = true;
    }
  }
}
