// Stand-in for the command stack of Syncfusion.Windows.Forms.Grid (Syncfusion.Grid):
// GridModelCommandManager with its undo and redo stacks and transactions, GridModelCommand (the
// base of an undoable change), GridChangeCellsCommand (a changed cell value),
// GridSelectionStateCommand and GridTransactionCommand. A command undoes its change when executed
// and pushes the command that redoes it: in Normal mode Push goes on the undo stack (and empties
// the redo stack), while undoing on the redo stack, while redoing on the undo stack, and inside a
// transaction on the transaction's own stack.
using System;
using System.Collections;
using Syncfusion.ComponentModel;

namespace Syncfusion.Windows.Forms.Grid
{
    public class GridModelCommandManager
    {
        private readonly GridModel _model;
        private readonly Stack _transactions = new Stack();

        internal GridModelCommandManager(GridModel model)
        {
            _model = model;
        }

        public Stack UndoStack { get; } = new Stack();

        public Stack RedoStack { get; } = new Stack();

        public bool Enabled { get; set; } = true;

        public GridCommandMode Mode { get; set; } = GridCommandMode.Normal;

        // Changes are recorded: the stack is on and not replaying an undo or redo.
        public bool ShouldGenerateUndoInfo => Enabled && Mode == GridCommandMode.Normal;

        public bool InTransaction => _transactions.Count > 0;

        public GridTransactionCommand CurrentTransactionCommand => _transactions.Count > 0 ? (GridTransactionCommand)_transactions.Peek() : null;

        public void Push(SyncfusionCommand command)
        {
            if (!Enabled || command == null)
                return;
            if (InTransaction)
                CurrentTransactionCommand.Stack.Push(command);
            else if (Mode == GridCommandMode.Undo)
                RedoStack.Push(command);
            else if (Mode == GridCommandMode.Redo)
                UndoStack.Push(command);
            else
            {
                UndoStack.Push(command);
                RedoStack.Clear();
            }
            _model.RaiseCommandStackChanged();
        }

        public void Undo()
        {
            Replay(UndoStack, GridCommandMode.Undo);
        }

        public void Redo()
        {
            Replay(RedoStack, GridCommandMode.Redo);
        }

        public void BeginTrans(string description)
        {
            _transactions.Push(new GridTransactionCommand(_model, description));
        }

        // Ends the innermost transaction; what it recorded becomes one command.
        public void CommitTrans()
        {
            if (!InTransaction)
                return;
            var transaction = (GridTransactionCommand)_transactions.Pop();
            if (transaction.Stack.Count > 0)
                Push(transaction);
        }

        // Ends the innermost transaction undoing what it recorded.
        public void Rollback()
        {
            if (!InTransaction)
                return;
            var transaction = (GridTransactionCommand)_transactions.Pop();
            bool enabled = Enabled;
            Enabled = false;
            try
            {
                while (transaction.Stack.Count > 0)
                    ((SyncfusionCommand)transaction.Stack.Pop()).Execute();
            }
            finally
            {
                Enabled = enabled;
            }
        }

        public void Clear()
        {
            UndoStack.Clear();
            RedoStack.Clear();
            _model.RaiseCommandStackChanged();
        }

        // Runs commands under a transaction of its own and returns what they pushed.
        internal GridTransactionCommand Capture(string description, Action action)
        {
            var capture = new GridTransactionCommand(_model, description);
            _transactions.Push(capture);
            try
            {
                action();
            }
            finally
            {
                _transactions.Pop();
            }
            return capture;
        }

        private void Replay(Stack stack, GridCommandMode mode)
        {
            if (stack.Count == 0)
                return;
            GridCommandMode previous = Mode;
            Mode = mode;
            try
            {
                ((SyncfusionCommand)stack.Pop()).Execute();
            }
            finally
            {
                Mode = previous;
            }
            _model.RaiseCommandStackChanged();
        }
    }

    public abstract class GridModelCommand : SyncfusionCommand
    {
        protected GridModelCommand(GridModel model)
        {
            Model = model;
        }

        public GridModel Model { get; }
    }

    // Changes recorded together (a paste, a fill down): executed, it undoes them all, last first.
    public class GridTransactionCommand : GridModelCommand
    {
        internal GridTransactionCommand(GridModel model, string description) : base(model)
        {
            SetDescription(description);
        }

        public Stack Stack { get; } = new Stack();

        public override void Execute()
        {
            object[] commands = Stack.ToArray();
            GridTransactionCommand inverse = Model.CommandStack.Capture(Description, () =>
            {
                foreach (SyncfusionCommand command in commands)
                    command.Execute();
            });
            if (inverse.Stack.Count > 0)
                Model.CommandStack.Push(inverse);
        }
    }

    // A changed cell: executed, it gives the cell its old value back. The record is kept, not
    // the row, so the cell is found again after the rows were sorted.
    public class GridChangeCellsCommand : GridModelCommand
    {
        private readonly object _recordKey;
        private readonly int _colIndex;
        private readonly object _oldValue;

        internal GridChangeCellsCommand(GridModel model, object recordKey, int colIndex, object oldValue) : base(model)
        {
            _recordKey = recordKey;
            _colIndex = colIndex;
            _oldValue = oldValue;
            SetDescription(string.Format("Change Cells C{0} {1}", colIndex, recordKey is int ? "R" + recordKey : recordKey.GetHashCode().ToString()));
        }

        public GridRangeInfo Range => GridRangeInfo.Cell(Model.RowOfRecordKey(_recordKey), _colIndex);

        public override void Execute()
        {
            int row = Model.RowOfRecordKey(_recordKey);
            if (row < 0)
                return;
            object current = Model.GetDataValue(row, _colIndex);
            Model.SetDataValue(row, _colIndex, _oldValue);
            Model.CommandStack.Push(new GridChangeCellsCommand(Model, _recordKey, _colIndex, current));
            Model.OnCellEdited(row, _colIndex, current);
        }
    }

    // A selection: executed, it selects these ranges again.
    public class GridSelectionStateCommand : GridModelCommand
    {
        private readonly GridRangeInfoList _ranges;

        public GridSelectionStateCommand(GridModel model, GridRangeInfoList ranges) : base(model)
        {
            _ranges = ranges?.Clone() ?? new GridRangeInfoList();
            SetDescription("Selection");
        }

        public override void Execute()
        {
            var current = new GridSelectionStateCommand(Model, Model.Selections.Ranges);
            Model.Selections.Ranges.Reset(_ranges.Clone());
            Model.CommandStack.Push(current);
        }
    }

    // Rows or columns hidden or shown: executed, it gives them their old state back.
    internal class GridHideRowColsCommand : GridModelCommand
    {
        private readonly bool _rows;
        private readonly int _from;
        private readonly int _to;
        private readonly bool[] _old;

        public GridHideRowColsCommand(GridModel model, bool rows, int from, int to, bool[] old) : base(model)
        {
            _rows = rows;
            _from = from;
            _to = to;
            _old = old;
            SetDescription(rows ? "Hide Rows" : "Hide Columns");
        }

        public override void Execute()
        {
            GridModelHideRowColsIndexer hidden = _rows ? Model.HideRows : Model.HideCols;
            hidden.SetRange(_from, _to, _old, false);
        }
    }
}
