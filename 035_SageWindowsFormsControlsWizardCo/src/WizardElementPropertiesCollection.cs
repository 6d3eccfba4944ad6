/*
 * Typed list of WizardElementProperties stored in a private ArrayList. The public typed members
 * forward straight to that list, and the explicit IList and ICollection members cast their object
 * arguments and call the typed members, so both routes change the same storage. Items keep the
 * order they were added in and duplicates are allowed.
 */
using System;
using System.Collections;
using System.ComponentModel.Design.Serialization;

namespace Sage.Windows.Forms.Controls.WizardComponent
{
	/// <summary>
	/// Collection of wizard element properties.
	/// </summary>
	public class WizardElementPropertiesCollection : System.Windows.Forms.BaseCollection, IList, ICollection, IEnumerable
	{
		/// <summary>
		/// Backing list; BaseCollection's List is overridden to return it, so every member goes through
		/// _elementList.
		/// </summary>
		private ArrayList  _elementList;
		public WizardElementPropertiesCollection()
		{
			_elementList = new ArrayList();
		}
		protected override ArrayList List
		{
			get
			{
				return _elementList;
			}
		}
		public WizardElementProperties this[ int index ]
		{
			get
			{
				// Read-only; an index outside 0 to Count-1 makes ArrayList throw
				// ArgumentOutOfRangeException.
				return( WizardElementProperties) _elementList[index] ;
			}
		}
		public void RemoveAt(int index)
		{
			_elementList.RemoveAt(index);
		}
		public void Insert(int index, WizardElementProperties value)
		{
			_elementList.Insert(index, value);
		}
		public void Remove(WizardElementProperties value)
		{
			// Removes only the first matching reference; a value not in the list is ignored.
			_elementList.Remove(value);
		}
		public bool Contains(WizardElementProperties value)
		{
			return _elementList.Contains(value);
		}
		public void Clear()
		{
			_elementList.Clear();
		}
		public int IndexOf(WizardElementProperties value)
		{
			return _elementList.IndexOf(value);
		}

		public int Add(WizardElementProperties value)
		{
			// Returns the new item's index, e.g. 0 for the first Add; null and duplicates are
			// accepted.
			return _elementList.Add(value);
		}
		public void AddRange( WizardElementProperties [] value)
		{
			// Appends in array order; a null array makes ArrayList throw ArgumentNullException.
			_elementList.AddRange( value);
		}
		public bool IsFixedSize 
		{
			get
			{
				return _elementList.IsFixedSize;
			}
		}

		public override int Count 
		{
			get
			{
				return _elementList.Count;
			}
		}
		object System.Collections.IList.this[ int index ]
		{
			get
			{
				return _elementList[index];
			}
			set
			{
				// Items can be read through IList but not replaced: the setter always throws.
				throw new NotSupportedException();
			}
		}
		void System.Collections.IList.RemoveAt(int index)
		{
			RemoveAt(index);
		}
		void System.Collections.IList.Insert(int index, object value)
		{
			// These forwarding casts throw InvalidCastException for objects of other types, while
			// null passes through.
			Insert(index, (WizardElementProperties)value);
		}
		void System.Collections.IList.Remove(object value)
		{
			Remove((WizardElementProperties)value);
		}
		bool System.Collections.IList.Contains(object value)
		{
			return Contains((WizardElementProperties)value);
		}
		void System.Collections.IList.Clear()
		{
			Clear();
		}
		int System.Collections.IList.IndexOf(object value)
		{
			return IndexOf((WizardElementProperties)value);
		}

		int System.Collections.IList.Add(object value)
		{
			return Add((WizardElementProperties)value);
		}
		bool System.Collections.ICollection.IsSynchronized 
		{
			get
			{
				return _elementList.IsSynchronized;
			}
		}

		int System.Collections.ICollection.Count
		{
			get
			{
				// Forwards to the overridden Count, so both report the ArrayList's count.
				return Count;
			}
		}
		void System.Collections.ICollection.CopyTo(Array array, int index)
		{
			_elementList.CopyTo( array, index);
		}
		object System.Collections.ICollection.SyncRoot
		{
			get
			{
				return _elementList.SyncRoot;
			}
		}

		System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
		{
			return _elementList.GetEnumerator();
		}
		/// <summary>
		/// Summary for property IsReadOnly 
		/// </summary>
		bool System.Collections.IList.IsReadOnly
		{
			get
			{
				// Forwards to the IsReadOnly inherited from BaseCollection.
				return IsReadOnly;
			}
		}
	}
}
