/*
 * Walks rows on two levels: the file manager's file cursor supplies the outer files, and within
 * each file a 1-based item index counts up to NumItems. Subclasses define NumItems and
 * GetRowBuffer, which loads the row for the current index. _curPos, _curIndex and _endIndex hold
 * the shared position; each Fetch method sets them and then calls GetRowBuffer with whether
 * navigation succeeded. MoveFile steps across files and skips any that have no items. FetchNext
 * also applies the filter list and switches to a single-file seek when the first filter is a
 * constant FILE_ID equality.
 */
using System;
using System.Collections;

namespace Sage.Data.CRE.Transactional
{
	internal class BaseDataCursor : DataBuffer, IDataCursor, IDisposable, IDataFilter
	{
		/// <summary>
		/// AtStart is before the first file, Normal is on an item, AtEnd is past the end; in AtEnd,
		/// FetchNext and FetchPrevious return no row.
		/// </summary>
		protected enum CursorPosition
		{
			AtStart,
			Normal,
			AtEnd
		}


		public BaseDataCursor(Type type) : base(type)
		{
		}

		#region Abstract or Virtual Methods

		/// <summary>
		/// Number of items in the current table.
		/// </summary>
		protected virtual int NumItems{ get {return 0;} }

		/// <summary>
		/// Get the current row of values into the local buffer
		/// </summary>
		/// <param name="nav">The move algorithm succeded overall</param>
		/// <returns>The row fetch succeeded</returns>
		protected virtual bool GetRowBuffer(bool nav)
		{
			return false;
		}

		#endregion


		/// <summary>
		/// Moves the file cursor one file and resets the item range, repeating while the new file
		/// has no items (_endIndex == 1). Forward lands on item 1 and backward on the last item.
		/// Running off either end sets AtEnd or AtStart and returns false.
		/// </summary>
		protected bool MoveFile(bool forward)
		{
			bool ret = false;

			if (forward)
			{
				do
				{
					ret = _mgr.Files.FetchNext();
					if (ret)
					{
						_curPos = CursorPosition.Normal;
						// Example: NumItems 3 gives _endIndex 4, so FetchNext visits items 1 to 3
						// and moves to the next file once _curIndex reaches 4.
						_endIndex = NumItems+1;
						_curIndex = 1;
					}
					else
					{
						_curPos = CursorPosition.AtEnd;
					}
				} while (ret && _endIndex == 1);
			}
			else
			{
				do
				{
					ret = _mgr.Files.FetchPrevious();
					if (ret)
					{
						_curPos = CursorPosition.Normal;
						_endIndex = NumItems+1;
						_curIndex = _endIndex-1;
					}
					else
					{
						_curPos = CursorPosition.AtStart;
					}
				} while (ret && _endIndex == 1);
			}

			return ret;
		}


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
			get 
			{ 
				Validations.OpenCursorState(_state);
				return this; 
			}
		}

		public CursorState State
		{
			get { return _state; }
		}

		/// <summary>
		/// Sums NumItems over every file from the first, ignoring filters. This moves the file
		/// cursor, so fields 1 and 2 of the buffer are saved, written back, and used by FetchEQ to
		/// reposition.
		/// </summary>
		public int RecordCount
		{
			get 
			{ 
				Validations.OpenCursorState(_state);
				int oldFileID = GetInt32(1);
				int oldIndex = GetInt32(2);
				int count = 0;
				bool ret = _mgr.Files.FetchFirst();
				while (ret)
				{
					count += NumItems;
					ret = _mgr.Files.FetchNext();
				}
				PutInt32(1,oldFileID);
				PutInt32(2,oldIndex);
				this.FetchEQ();
				return count;
			}
		}

		public int Index
		{
			get 
			{
				Validations.OpenCursorState(_state);
				return GetIndexNumByOrdinal(0);
			}
			// Setting only checks the number: GetIndexName throws for anything but 0, and nothing
			// is stored.
			set 
			{
				Validations.OpenCursorState(_state);
				string name = GetIndexName(value);  // to generate the exception if bad index
			}
		}

		/// <summary>
		/// Only the first call on an open cursor closes the manager, drops the buffer and raises
		/// Closed; later calls, including Dispose, do nothing.
		/// </summary>
		public void Close()
		{
			if (_state == CursorState.Open)
			{
				_state = CursorState.Closed;
				_mgr.Close();
				_mgr = null;
				this.CloseBuffer();
				if (Closed != null)
					Closed(this, EventArgs.Empty);
			}
		}

		public event EventHandler Closed;
		/// <summary>
		/// On the first call with a constant FILE_ID equality filter, seeks that file with FetchEQ
		/// instead of scanning. If that row fails the filter, the recursive call takes the ordinary
		/// path, because _navSpecial is now set.
		/// </summary>
		public bool FetchNext()
		{
			// See if we are a file by ID cursor and if this is the first fetch
			int fileID = 0;
			if (!_navSpecial && SetFileIdMode(out fileID))
			{
				this["FILE_ID"] = fileID;
				_navSpecial = true;
				return (FetchEQ() && (PassesFilter(true) || FetchNext()));
			}
			// Normal (skip file by ID logic)
			bool nav = false;
			do
			{
				Validations.OpenCursorState(_state);
				switch (_curPos)
				{
					case CursorPosition.AtStart:
						nav = MoveFile(true);
						break;
					case CursorPosition.Normal:
						_curIndex++;
						if (_curIndex < _endIndex)
						{
							nav = true;
						}
						else
						{
							// if in File By Index mode
							if (_navSpecial)
							{
								// In single-file mode, passing the file's last item ends the scan
								// instead of moving on. Clearing the flag lets a later FetchNext
								// seek the file again.
								nav = false;
								_navSpecial = false;
							}
							else
							{
								nav = MoveFile(true);
							}
						}
						break;
					case CursorPosition.AtEnd:
					default:
						break;
				}
			} while(nav && !PassesFilter(nav));			
			return GetRowBuffer(nav);
		}

		/// <summary>
		/// Unlike FetchNext, steps back without consulting the filter list.
		/// </summary>
		public bool FetchPrevious()
		{
			bool nav = false;
			Validations.OpenCursorState(_state);
			switch (_curPos)
			{
				case CursorPosition.AtStart:
					nav = MoveFile(false);
					break;
				case CursorPosition.Normal:
					_curIndex--;
					if (_curIndex > 0)
					{
						nav = true;
					}
					else
					{
						nav = MoveFile(false);
					}
					break;
				case CursorPosition.AtEnd:
				default:
					break;
			}
			return GetRowBuffer(nav);
		}
		
		public bool FetchCurrent()
		{
			Validations.OpenCursorState(_state);
			bool nav = _mgr.Files.FetchCurrent();
			return GetRowBuffer(nav);
		}

		/// <summary>
		/// Lands on item 1 of the first file, or moves on to the first file that has items.
		/// </summary>
		public bool FetchFirst()
		{
			Validations.OpenCursorState(_state);
			bool nav = _mgr.Files.FetchFirst();
			if (nav)
			{
				_curPos = CursorPosition.Normal;
				_endIndex = NumItems+1;
				_curIndex = 1;
				if (_endIndex == 1)
				{
					nav = MoveFile(true);
				}
			}
			else
			{
				_curPos = CursorPosition.AtEnd;
			}
			return GetRowBuffer(nav);
		}

		public bool FetchLast()
		{
			Validations.OpenCursorState(_state);
			bool nav = _mgr.Files.FetchLast();
			if (nav)
			{
				_curPos = CursorPosition.Normal;
				_endIndex = NumItems+1;
				_curIndex = _endIndex-1;
				if (_endIndex == 1)
				{
					nav = MoveFile(false);
				}
			}
			else
			{
				_curPos = CursorPosition.AtEnd;
			}
			return GetRowBuffer(nav);
		}

		/// <summary>
		/// Seeks the file whose FILE_ID is in this buffer and takes the item index from the
		/// _indexer field. An empty file moves forward to the next file with items.
		/// </summary>
		public bool FetchEQ()
		{
			Validations.OpenCursorState(_state);
			_mgr.FileBuffer[_numFileID] = this["FILE_ID"];
			bool nav = _mgr.Files.FetchEQ();
			if (nav)
			{
				_curPos = CursorPosition.Normal;
				_endIndex = NumItems+1;
				_curIndex = (int)this[_indexer];
				if (_endIndex == 1)
				{
					nav = MoveFile(true);
				}
			}
			else
			{
				_curPos = CursorPosition.AtEnd;
			}
			return GetRowBuffer(nav);
		}

		#endregion

		#region IDisposable Members

		public void Dispose()
		{
			Close();
		}

		#endregion

		#region IDataFilter Members

		public void ClearFilter()
		{
			_filterList = null;
		}

		/// <summary>
		/// pushDown is not consulted; the list is only used by FetchNext.
		/// </summary>
		public void SetFilter(ArrayList filterList, bool pushDown)
		{
			_filterList = filterList;
		}

		// Private Filter members

		private bool SetFileIdMode(out int fileId)
		{
			// True only when the first filter is FILE_ID equal to a constant and no later filter
			// names FILE_ID. Example: [FILE_ID = 7] gives true with fileId 7, while [FILE_ID = 7,
			// FILE_ID = 9] gives false.
			fileId = 0;
			if (_filterList == null)
				return false;
			bool ret = false;
			// usually the results of the IL compare to an int value
			if ( _filterList.Count >= 1 && ((ValueFilter)_filterList[0])._fieldNumber == _numFileID && 
				((ValueFilter)_filterList[0])._compareOperator == FilterCompareOperator.Equal && 
				((ValueFilter)_filterList[0])._valueIsFieldNumber == false )
			{
				fileId = (int)((ValueFilter)_filterList[0])._value;
				ret = true;
			}
			// but it gives us more than one (probably?) if we put in a range or multipe file ID's
			for (int ri = 1; ri < _filterList.Count; ++ri)
				if (((ValueFilter)_filterList[ri])._fieldNumber == _numFileID)
				{
					ret = false;
					fileId = 0;
				}
			return ret;
		}

		/// <summary>
		/// ORs groups in which a run of And-connected filters is joined with the filter after it.
		/// Example: A(And), B(Or), C(Or) passes when (A and B) or C. Evaluation stops at the first
		/// passing group. A null list passes every row; an empty list passes none.
		/// </summary>
		private bool PassesFilter(bool nav)
		{
			if (_filterList == null)
				return true;
			bool passed = false;
			for (int i = 0; i < _filterList.Count; ++i)
			{
				ValueFilter vf = (ValueFilter)_filterList[i];
				
				// Do compound evaluation
				if (vf._connector == FilterConnector.And)
				{
					// Evaluate current
					bool conjunct = EvaluateFilter(vf,nav);
					// Evaluate subsequent on-and-on.
					while (vf._connector == FilterConnector.And && ++i < _filterList.Count)
					{
						vf = (ValueFilter)_filterList[i];
						conjunct &= EvaluateFilter(vf,nav);
					}
					passed |= conjunct;
					// Didn't pass anything, conjucted falses, keep going through filters.
					if (!passed)
						continue;
					// Or values in existing filters, loop breaks with a fail eval at the end of the filter chain (the 'null and' so to speak).
					break;
				}

				// Or evaulation, determine if we should THINK about skipping any further evaluations after this one
				passed |= EvaluateFilter(vf,nav);
				if (passed)
					break;
			}
			return passed;
		}

		/// <summary>
		/// Compares the row's field with the filter's constant, or with another field of the same
		/// row, after converting that value to the row value's type. The sign of CompareTo decides
		/// the result: row 5 against 3 is positive and passes GreaterThan, GreaterThanEqual and
		/// NotEqual.
		/// </summary>
		private bool EvaluateFilter(ValueFilter filter, bool nav)
		{
			// Create the type table
			Hashtable TypeTable = new Hashtable(26,0.5f);
			TypeTable.Add("System.String",0);
			TypeTable.Add("System.Int32",1);
			TypeTable.Add("System.UInt32",2);
			TypeTable.Add("System.Int16",3);
			TypeTable.Add("System.UInt16",4);
			TypeTable.Add("System.Int64",5);
			TypeTable.Add("System.UInt64",6);
			TypeTable.Add("System.Double",7);
			TypeTable.Add("System.Decimal",8);
			TypeTable.Add("System.Byte",9);
			TypeTable.Add("System.SByte",10);
			TypeTable.Add("System.Boolean",11);
			TypeTable.Add("System.DateTime",12);
			
			// Perform the evaluation
			bool passed = false;
			// When no row can be loaded, the filter fails.
			if (GetRowBuffer(nav))
			{
				object fromDataRow = this[filter._fieldNumber];
				object val = filter._value;
				if (filter._valueIsFieldNumber)
				{
					val = this[ (int)filter._value ];
				}

				int result = 0;
				// Keyed by the row value's type name. A type not listed leaves result at 0, which
				// counts as equal.
				int? c = TypeTable[fromDataRow.GetType().ToString()] as int?;
				switch (c)
				{
					case 0:	//typeof(string):
					    result = ((string)fromDataRow).CompareTo(val.ToString());
						break;
					case 1:	//typeof(int):
						result = ((int)fromDataRow).CompareTo(Convert.ToInt32(val));
						break;
					case 2:	//typeof(uint):
						result = ((uint)fromDataRow).CompareTo(Convert.ToUInt32(val));
						break;
					case 3://typeof(short):
						result = ((short)fromDataRow).CompareTo(Convert.ToInt16(val));
						break;
					case 4: //typeof(ushort):
						result = ((ushort)fromDataRow).CompareTo(Convert.ToUInt16(val));
						break;
					case 5://typeof(long):
						result = ((long)fromDataRow).CompareTo(Convert.ToInt64(val));
						break;
					case 6://typeof(ulong):
						result = ((ulong)fromDataRow).CompareTo(Convert.ToUInt64(val));
						break;
					case 7://typeof(double):
						result = ((double)fromDataRow).CompareTo(Convert.ToDouble(val));
						break;
					case 8://typeof(decimal):
						result = ((decimal)fromDataRow).CompareTo(Convert.ToDecimal(val));
						break;
					case 9://typeof(byte):
						result = ((byte)fromDataRow).CompareTo(Convert.ToByte(val));
						break;
					case 10://typeof(sbyte):
						result = ((sbyte)fromDataRow).CompareTo(Convert.ToSByte(val));
						break;
					case 11://typeof(bool):
						result = ((bool)fromDataRow).CompareTo(Convert.ToBoolean(val));
						break;
					case 12://typeof(DateTime):
						result = ((DateTime)fromDataRow).CompareTo(Convert.ToDateTime(val));
						break;
				}

				switch (filter._compareOperator)
				{
					case FilterCompareOperator.Equal:
						passed = (result == 0);
						break;
					case FilterCompareOperator.GreaterThan:
						passed = (result > 0);
						break;
					case FilterCompareOperator.GreaterThanEqual:
						passed = (result >= 0);
						break;
					case FilterCompareOperator.LessThan:
						passed = (result < 0);
						break;
					case FilterCompareOperator.LessThanEqual:
						passed = (result <= 0);
						break;
					case FilterCompareOperator.NotEqual:
						passed = (result != 0);
						break;
					case FilterCompareOperator.Like:
						throw new Exception("Like not available on system tables.");
				}
			}
			return passed;
		}
		#endregion
		
		protected CursorState _state;
		protected IDataConnection _con;
		protected int _numFileID;
		/// <summary>
		/// 1-based position of the current item; valid items run from 1 to _endIndex - 1.
		/// </summary>
		protected int _curIndex;
		/// <summary>
		/// NumItems + 1 for the current file, so 1 marks an empty file.
		/// </summary>
		protected int _endIndex;
		protected CursorPosition _curPos;
		protected IFileManager _mgr;
		/// <summary>
		/// Buffer field FetchEQ reads the item index from.
		/// </summary>
		protected string _indexer;
		protected bool _navSpecial = false; // the cursor uses this flag to drop into normal cursor operation after the FETCH_FRST, NEXT sequences in the FBI cursor
		/// <summary>
		/// Null means no filtering.
		/// </summary>
		protected ArrayList _filterList = null;
	}
}
