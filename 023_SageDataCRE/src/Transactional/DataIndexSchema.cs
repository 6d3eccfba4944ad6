/*
 * Answers index lookups for a table that has only a primary key and the NoKey pseudo-index,
 * mapping between ordinal, number and name through StandardConsts.Indexes. The field lists come
 * from the arrays given to PrimaryKeyAndNoKey, and any number, name or ordinal other than those
 * two is rejected with an exception.
 */
using System;

namespace Sage.Data.CRE.Transactional
{
	/// <summary>
	/// Two indexes: the primary key (number 0, ordinal 0) over the given fields and NoKey (number
	/// -1, ordinal 1) over none.
	/// </summary>
	internal class DataIndexSchema : IDataIndexSchema
	{
		/// <summary>
		/// Stored as given, not copied, so later changes the caller makes to the arrays show
		/// through GetIndexFieldNames and GetIndexFieldNumbers.
		/// </summary>
		private string[] _fieldNames;
		private int[] _fieldNums;

		private DataIndexSchema(string[] fieldNames, int[] fieldNums)
		{
			_fieldNames = fieldNames;
			_fieldNums = fieldNums;
		}

		public static DataIndexSchema PrimaryKeyAndNoKey(string[] fieldNames, int[] fieldNums)
		{
			return new DataIndexSchema(fieldNames, fieldNums);
		}

		/// <summary>
		/// Every lookup that takes a number goes through here, so an unknown number throws
		/// ArgumentException instead of being read as NoKey.
		/// </summary>
		private bool IsPrimaryKey(int num)
		{
			if (num == StandardConsts.Indexes.PrimaryKey_Num) return true;
			if (num == StandardConsts.Indexes.NoKey_Num) return false;
			throw new ArgumentException(string.Format("No index number {0} was found.", num), "num");
		}

		#region IDataIndexSchema Members

		public int IndexCount
		{
			get { return 2; }
		}

		public int GetIndexNumByOrdinal(int ord)
		{
			switch (ord)
			{
				case 0:
					return StandardConsts.Indexes.PrimaryKey_Num;
				case 1:
					return StandardConsts.Indexes.NoKey_Num;
				default:
					throw new IndexOutOfRangeException();
			}
		}

		public string GetIndexName(int num)
		{
			return IsPrimaryKey(num) ? StandardConsts.Indexes.PrimaryKey_Name : StandardConsts.Indexes.NoKey_Name;
		}

		public int GetIndexNum(string name)
		{
			// Names are compared with ==, so the case must match exactly.
			if (name == StandardConsts.Indexes.PrimaryKey_Name) return StandardConsts.Indexes.PrimaryKey_Num;
			if (name == StandardConsts.Indexes.NoKey_Name) return StandardConsts.Indexes.NoKey_Num;
			throw new ArgumentException(string.Format("No index with name {0} was found.", name), "name");
		}

		public string[] GetIndexFieldNames(int num)
		{
			return IsPrimaryKey(num) ? _fieldNames : new string[0];
		}

		public int[] GetIndexFieldNumbers(int num)
		{
			return IsPrimaryKey(num) ? _fieldNums : new int[0];
		}

		#endregion
	}
}
