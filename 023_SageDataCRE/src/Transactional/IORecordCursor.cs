/*
 * Wraps a virtual record as a data cursor. The constructor builds field and index schemas from the
 * record's dictionary and record number, then starts Open on key 0. Navigation and change calls
 * first check that the cursor is open, then delegate to the record with the current key number.
 * Filter, row-level security and lock calls go to the record directly, without a state check.
 * Closing drops the record reference and raises Closed.
 */
using System;

namespace Sage.Data.CRE.Transactional
{
	internal class IORecordCursor : DataRecordBufferBase, IDataCursor, IDataChange, IBreakableCursor, IDataCursorEx, IDataFilter, IDataRecordSecurity, IDataRecordLock
	{
		private IDataConnection _con;
		private CursorState _state;
		private IVirtualRecord _vrec;
		private IORecordFieldSchema _fieldSchema;
		private IORecordIndexSchema _indexSchema;
		private int _index;
		#region Constructors
		/// <summary>
		/// Casts the object to IVirtualRecord, so an object of any other type throws
		/// InvalidCastException.
		/// </summary>
		public IORecordCursor(IDataConnection con, Object o) : this(con, (IVirtualRecord) o) {}
		public IORecordCursor(IDataConnection con, IVirtualRecord vrec)
		{
			_con = con;
			_state = CursorState.Open;
			_vrec = vrec;
			_fieldSchema = new IORecordFieldSchema(_vrec.Dictionary, vrec.RecordNum);
			_indexSchema = new IORecordIndexSchema(_vrec.Dictionary, vrec.RecordNum);
			_index = 0;
		}

		#endregion Constructors
		#region Cursor Closed Event

		public event EventHandler Closed;

		#endregion Cursor Closed Event
		#region Locked/Unlocked Event

		public event EventHandler Locked;
		public event EventHandler Unlocked;

		#endregion Locked/Unlocked Event
		/// <summary>
		/// Only the first call made while Open has any effect, so Closed fires at most once. Close,
		/// Break and Dispose all come here with CursorState.Closed.
		/// </summary>
		public void Close(CursorState state)
		{
			if (_state == CursorState.Open) {
				_state = state;
				_vrec = null;
				// Fire the Closed Event
				Closed?.Invoke(this, EventArgs.Empty);
			}
		}

		#region IDataRecord/IDataFieldSchema
		public override IDataFieldSchema FieldSchema
		{
			get { return _fieldSchema; }
		}
		public override Object this [int num]
		{
			get { return _vrec.GetField(num); }
			set { _vrec.PutField(num, value); }
		}

		/// <summary>
		/// The name is resolved through the field schema, which upper-cases it, so lookups ignore
		/// case.
		/// </summary>
		public override Object this [String name]
		{
			get { int num = _fieldSchema.GetFieldNum(name); return _vrec.GetField(num); }
			set { int num = _fieldSchema.GetFieldNum(name); _vrec.PutField(num, value); }
		}

		public override void Clear()
		{
			_vrec.Clear();
		}
		#endregion IDataRecord/IDataFieldSchema
		#region IDataCursor Members

		public IDataConnection Connection
		{
			get { return _con; }
		}

		public IDataRecordBuffer RecordBuffer 
		{
			get { return this; }
		}

		public IDataIndexSchema IndexSchema
		{
			get { Validations.OpenCursorState(_state); return _indexSchema; }
		}

		public CursorState State
		{
			get { return _state; }
		}

		public int RecordCount
		{
			get { Validations.OpenCursorState(_state); return _vrec.NumRecords; }
		}
		public void Close()
		{
			Close(CursorState.Closed);
		}

		public int Index
		{
			get { Validations.OpenCursorState(_state); return _index; }
			// Index values are key IDs: 0 is the simulated primary key and alternate keys start at
			// 1. GetIndexName is called only because it throws ArgumentException for an unknown
			// ID, which leaves _index unchanged.
			set { Validations.OpenCursorState(_state); 
				  _indexSchema.GetIndexName(value);
				  _index = value; 
				}
		}

		public bool FetchNext()
		{
			Validations.OpenCursorState(_state);
			// Each fetch moves along the key chosen by Index and returns the record's success
			// flag.
			return _vrec.FetchNext(_index, false);
		}

		public bool FetchPrevious()
		{
			Validations.OpenCursorState(_state);
			return _vrec.FetchPrevious(_index, false);
		}

		public bool FetchCurrent()
		{
			Validations.OpenCursorState(_state);
			return _vrec.FetchCurrent(_index, false);
		}

		public bool FetchFirst()
		{
			Validations.OpenCursorState(_state);
			return _vrec.FetchFirst(_index, false);
		}

		public bool FetchLast()
		{
			Validations.OpenCursorState(_state);
			return _vrec.FetchLast(_index, false);
		}

		public bool FetchEQ()
		{
			Validations.OpenCursorState(_state);
			return _vrec.FetchEQ(_index, false);
		}

		public void Dispose()
		{
			Close();
		}
		#endregion
		#region IDataChange Members

		public void Insert()
		{
			Validations.OpenCursorState(_state);
			_vrec.Insert();
		}

		public void Update()
		{
			Validations.OpenCursorState(_state);
			_vrec.Update();
		}

		public void Delete()
		{
			Validations.OpenCursorState(_state);
			_vrec.Delete();
		}

		#endregion
		#region IBreakableCursor Members

		public void Break()
		{
			Close(CursorState.Closed);
		}

		#endregion
		#region IDataCursorEx Members

		public bool FetchGE()
		{
			Validations.OpenCursorState(_state);
			return _vrec.FetchGE(_index, false);
		}

		public bool FetchGT()
		{
			Validations.OpenCursorState(_state);
			return _vrec.FetchGT(_index, false);
		}

		public bool FetchDefaults()
		{
			Validations.OpenCursorState(_state);
			return _vrec.FetchDefaults();
		}

		/// <summary>
		/// Returns the same count as RecordCount.
		/// </summary>
		public int FetchCount()
		{
			Validations.OpenCursorState(_state);
			return _vrec.NumRecords;
		}

		#endregion
		#region IDataFilter Members
		/// <summary>
		/// The record must also implement IVirtualBaseRecord, or the cast throws
		/// InvalidCastException.
		/// </summary>
		public void ClearFilter()
		{
			((IVirtualBaseRecord) _vrec).ClearFilter();
		}

		public void SetFilter(System.Collections.ArrayList filters, bool pushDown)
		{
			((IVirtualBaseRecord) _vrec).SetFilter(filters, pushDown);
		}
		#endregion
		#region IDataRecordSecurity Members

		public void EnableRLS(System.Collections.ArrayList listOfFileAndAuthNumbers)
		{
			_vrec.EnableRLS(listOfFileAndAuthNumbers);
		}

		public void DisableRLS(System.Collections.ArrayList listOfFileAndAuthNumbers)
		{
			_vrec.DisableRLS(listOfFileAndAuthNumbers);
		}

		#endregion
		#region IDataRecordLock Members
		/// <summary>
		/// Locked is raised only after LockRecord returns, so a failed lock raises no event.
		/// </summary>
		public void LockRecord()
		{
			_vrec.LockRecord();
			// Fire the Locked Event
			 Locked?.Invoke(this, EventArgs.Empty);
		}

		public void UnlockAllRecords()
		{
			_vrec.UnlockAllRecords();
			// Fire the Unlocked Event
			Unlocked?.Invoke(this, EventArgs.Empty);
		}

		#endregion
	}
}
