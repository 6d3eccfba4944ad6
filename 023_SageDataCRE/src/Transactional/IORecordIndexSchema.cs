using System;
using System.Collections;

namespace Sage.Data.CRE.Transactional
{
	/// <summary>
	/// Index list for one record: the simulated primary key with ID 0 first, then every alternate
	/// key whose RecordNum matches, in key ID order.
	/// </summary>
	internal class IORecordIndexSchema : IDataIndexSchema
	{
		private IVirtualDictionary _dct;
		private ArrayList _keys;

		// Constructor for IOIndexSchema. Loads the keys that are used
		// for for the record that is identified by the record number.
		public IORecordIndexSchema(IVirtualDictionary dct, int num)
		{
			_dct = dct;
			_keys = new ArrayList();
			// We are going to simulate the primary key. By convention, it will always exist and
			// will have an ID of 0
			KeyDef primaryKey = new KeyDef();
			primaryKey.KeyID = 0;
			primaryKey.KeyDescription = "PrimaryKey";
			RecordDef recDef = _dct.GetRecordDef(num);
			// The primary key is taken to be the leading NumKeyFields fields of the record. All
			// fifteen slots are filled in sequence, but only the first NumFields are read back.
			primaryKey.NumFields = recDef.NumKeyFields;
			int i = 0;
			primaryKey.FieldNum1 = recDef.StartField + i++;
			primaryKey.FieldNum2 = recDef.StartField + i++;
			primaryKey.FieldNum3 = recDef.StartField + i++;
			primaryKey.FieldNum4 = recDef.StartField + i++;
			primaryKey.FieldNum5 = recDef.StartField + i++;
			primaryKey.FieldNum6 = recDef.StartField + i++;
			primaryKey.FieldNum7 = recDef.StartField + i++;
			primaryKey.FieldNum8 = recDef.StartField + i++;
			primaryKey.FieldNum9 = recDef.StartField + i++;
			primaryKey.FieldNum10 = recDef.StartField + i++;
			primaryKey.FieldNum11 = recDef.StartField + i++;
			primaryKey.FieldNum12 = recDef.StartField + i++;
			primaryKey.FieldNum13 = recDef.StartField + i++;
			primaryKey.FieldNum14 = recDef.StartField + i++;
			primaryKey.FieldNum15 = recDef.StartField + i++;
			_keys.Add(primaryKey);
			// Get alternate keys assuming record is in file
			FileDef fileDef = _dct.GetFileDef();
			// Alternate key IDs run from 1 to NumAltKeys and are stamped on the KeyDef here, so
			// they match the Index property values.
			for (int j = 1; j <= fileDef.NumAltKeys; j++) //KeyID starts at 1
			{
				KeyDef keyDef = _dct.GetKeyDef(j);
				if (num != keyDef.RecordNum) 
					continue;
				keyDef.KeyID = j;
				_keys.Add(keyDef);
			}
		}

		// Helper function to get the key key fields associated with the key as an array of integers.
		private int[] GetKeyFields(KeyDef keyDef)
		{
			int[] a = new int[] { 
					keyDef.FieldNum1, keyDef.FieldNum2, keyDef.FieldNum3, keyDef.FieldNum4, keyDef.FieldNum5,
					keyDef.FieldNum6, keyDef.FieldNum7, keyDef.FieldNum8, keyDef.FieldNum9, keyDef.FieldNum10,
					keyDef.FieldNum11, keyDef.FieldNum12, keyDef.FieldNum13, keyDef.FieldNum14, keyDef.FieldNum15
			};
			return a;
		}

		#region IDataIndexSchema Members
		public int IndexCount {get { return _keys.Count; } }

		public int GetIndexNum(string name)
		{
			foreach (KeyDef keyDef in _keys) {
				if (name == keyDef.KeyDescription)
					return keyDef.KeyID;
			}
			string s = String.Format("No index with name {0} was found.", name);
			throw new ArgumentException(s, "name");
		}

		public string GetIndexName(int num)
		{
			foreach (KeyDef keyDef in _keys) {
				if (num == keyDef.KeyID)
					return keyDef.KeyDescription;
			}
			string s = String.Format("No index number {0} was found.", num);
			throw new ArgumentException(s, "num");
		}

		/// <summary>
		/// ord is a list position, not a key ID; a position outside 0 to IndexCount-1 throws
		/// ArgumentOutOfRangeException.
		/// </summary>
		public int GetIndexNumByOrdinal(int ord)
		{
			return ((KeyDef) _keys[ord]).KeyID;
		}

		// Get the names of key fields in the index.
		public string[] GetIndexFieldNames(int num)
		{
			foreach (KeyDef keyDef in _keys) {
				if (num == keyDef.KeyID) {
					int[] fieldNumbers = GetKeyFields(keyDef);
					string[] fieldNames = new string[keyDef.NumFields];
					// NumFields must not exceed 15, or fieldNumbers is indexed past its end.
					for (int i = 0; i < keyDef.NumFields; ++i) {
						FieldDef fieldDef = _dct.GetFieldDef(fieldNumbers[i]);
						fieldNames[i] = fieldDef.FieldName;
					}
					return fieldNames;
				}
			}
			string s = String.Format("No index number {0} was found.", num);
			throw new ArgumentException(s, "num");
		}

		// Get the numbers of the key fields in the index.
		public int[] GetIndexFieldNumbers(int num)
		{
			foreach (KeyDef keyDef in _keys) {
				if (num == keyDef.KeyID) {
					int[] fieldNumbers = GetKeyFields(keyDef);
					int[] a = new int[keyDef.NumFields];
					for (int i = 0; i < keyDef.NumFields; ++i)
						a[i] = fieldNumbers[i];
					return a;
				}
			}
			string s = String.Format("No index number {0} was found.", num);
			throw new ArgumentException(s, "num");
		}
		#endregion
	}
}
