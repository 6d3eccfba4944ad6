/*
 * Exposes field metadata for one record type in a virtual dictionary. The field count comes from
 * the record definition. Name lookups, definitions and types are delegated to the dictionary,
 * using dictionary-wide field numbers.
 */
using System;

namespace Sage.Data.CRE.Transactional
{
	internal class IORecordFieldSchema : IDataFieldSchema, IDataFieldSchemaEx
	{
		private IVirtualDictionary _dct;
		private RecordDef _recDef;

		public IORecordFieldSchema(IVirtualDictionary dct, int num)
		{
			_dct = dct;
			_recDef = _dct.GetRecordDef(num);
		}

		#region IDataFieldSchema Members
		public int FieldCount { get { return _recDef.NumFields; } }
		public bool IsValidFieldName(String name) { return _dct.IsValidFieldName(name); }
		public int GetFieldNum(string name) { return _dct.GetFieldNum(name.ToUpper()); }
		/// <summary>
		/// Converts a record-relative ordinal into a dictionary field number: with StartField 40,
		/// ordinal 2 gives 42.
		/// </summary>
		public int GetFieldNumByOrdinal(int i) { return _recDef.StartField+i; }
		public string GetFieldName(int num) { return _dct.GetFieldDef(num).FieldName; }
		public string GetFieldDescription(int num) { return _dct.GetFieldDef(num).FieldDescription; }
		public Type GetFieldType(int num) { return _dct.GetFieldType(num); }
		#endregion
		#region IDataFieldSchemaEx Members
		public FieldDef GetFieldDef(int num) { return _dct.GetFieldDef(num); }
		#endregion
	}
}
