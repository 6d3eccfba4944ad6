/*
 * Sorts an ArrayList of DictionaryEntry items by key with a recursive top-down merge sort,
 * rearranging the caller's list in place. DoSort puts the direction, comparer and list in fields
 * that Sort, Merge and Compare then share, so one instance should run only one sort at a time.
 * Null, DBNull and empty-string keys end up after all other keys in either direction.
 */
using System;
using System.Collections;

namespace Sage.AOF
{
	public class MergeSort
	{
		private ArrayList _list = new ArrayList();
		private IComparer _comparisonMethod = null;
		private bool	 _reverse = false;

		public ArrayList DoSort(ArrayList list, bool reverse,IComparer comparisonMethod)
		{
			_reverse = reverse;
			_comparisonMethod = comparisonMethod;
			_list = list;

			// An empty list gives Sort(0, -1), which returns at once, and the same list object is
			// handed back.
			Sort(0,list.Count -1);

			return _list;
		}

		private void Sort(int start, int end)
		{
			if(start >= end) return;

			// For start 0 and end 4, middle is 2, so 0..2 and 3..4 are sorted first and then
			// Merge(0, 3, 4) joins them, the second argument being where the right half begins.
			int middle = (start+end)/2;

			Sort(start, middle);
			Sort(middle + 1, end);

			Merge(start,middle + 1, end);
		}

		private void Merge(int start,int middle, int end)
		{		
			int startIndex = start;
			int middleIndex = middle;
			int index = 0;
			object[] result = new object[end-start+1];

			while((startIndex != middle) && (middleIndex != end+1))
			{
				if(Compare((DictionaryEntry)_list[startIndex],(DictionaryEntry)_list[middleIndex]) > 0)
				{
					result[index++]= _list[middleIndex++];
				}
				else
				{
					result[index++]= _list[startIndex++];
				}
			}

			if(startIndex == middle)
			{
				while(middleIndex != end+1)
				{
					result[index++] = _list[middleIndex++];
				}
			}
			else
			{
				if(middleIndex == end+1)
					while(startIndex != middle)
					{
						result[index++] = _list[startIndex++];
					}
			}
			for(int i=start;i <= end;i++)
			{
				_list[i] = result[i-start];
			}
		}

		private int Compare(DictionaryEntry firstEntry, DictionaryEntry secondEntry)
		{
			object first = firstEntry.Key;
			object second = secondEntry.Key;

			if(_reverse)
			{
				first = secondEntry.Key;
				second = firstEntry.Key;
			}

			if((second == null) || (second is System.DBNull)  || ((second is string) && (((string)second).Length == 0)))
			{				
				if(_reverse==false)
					return -1;
				else
					return 1;
				
			}
			if((first == null) || (first is System.DBNull) || ((first is string) && (((string)first).Length ==0)))
			{
				if(_reverse==false)
					return 1;
				else
					return -1;
			}
						
			// With no comparer, every non-empty key must implement IComparable or this cast
			// throws.
			if(_comparisonMethod == null) return ((IComparable)first).CompareTo(second);

			return _comparisonMethod.Compare(first,second);
		}
    }
}
