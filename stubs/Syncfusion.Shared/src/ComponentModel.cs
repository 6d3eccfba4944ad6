// Stand-in for Syncfusion.ComponentModel.SyncfusionCommand and OperationFeedback
// (Syncfusion.Shared): an undoable command with its description, and the progress and cancel
// state of a long grid operation (there is no progress window: nothing asks the user to cancel
// or to confirm a rollback, so a failed operation keeps what it did).
using System;

namespace Syncfusion.ComponentModel
{
    public abstract class SyncfusionCommand
    {
        private string _description = "";

        public string Description => _description;

        public abstract void Execute();

        protected void SetDescription(string description)
        {
            _description = description ?? "";
        }
    }

    public class OperationFeedback : IDisposable
    {
        public OperationFeedback(object owner)
        {
            Owner = owner;
        }

        public object Owner { get; }

        public string Description { get; set; } = "";

        public bool AllowRollback { get; set; }

        public bool AllowNestedProgress { get; set; }

        public int PercentComplete { get; set; }

        // Set when the user asked to stop; no window asks here.
        public bool ShouldCancel { get; set; }

        public bool RollbackConfirmed { get; set; }

        public bool Closed { get; private set; }

        public void Close()
        {
            Closed = true;
        }

        public void Dispose()
        {
            Close();
        }
    }
}
