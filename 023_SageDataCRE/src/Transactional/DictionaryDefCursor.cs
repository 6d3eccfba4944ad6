using System;
using System.Collections;

namespace Sage.Data.CRE.Transactional
{
	/// <summary>
	/// Cursor over one kind of dictionary definition, as AuthDefCursor is over AuthDefs: the rows
	/// of each file are its definitions 1..N, with FILE_ID taken from the file manager and the
	/// item number stamped on each row. FILE_DEFS has one row per file.
	/// </summary>
	internal class DictionaryDefCursor : BaseDataCursor
	{
		public static readonly string[] Kinds = { "FILE_DEFS", "HEAD_DEFS", "RECORD_DEFS", "KEY_DEFS", "FIELD_DEFS", "ITEM_ALPHAS" };
		private static readonly Type[] Types = { typeof(FileDef), typeof(HeadDef), typeof(RecordDef), typeof(KeyDef), typeof(FieldDef), typeof(ItemAlpha) };
		private static readonly string[] Indexers = { "FILE_ID", "HEADER_ID", "RECORD_ID", "KEY_ID", "FIELD_ID", "ID" };

		private int _kind;
		/// <summary>
		/// For ITEM_ALPHAS: the field number and item number of each row of the current file.
		/// </summary>
		private ArrayList _items = new ArrayList();

		public DictionaryDefCursor(IDataConnection con, IFileManager mgr, string kind) : base(Types[Array.IndexOf(Kinds, kind)])
		{
			_kind = Array.IndexOf(Kinds, kind);
			_state = CursorState.Open;
			_con = con;
			_mgr = mgr;
			_numFileID = _mgr.FileBuffer.FieldSchema.GetFieldNum("FILE_ID");
			_curIndex = 0;
			_endIndex = 0;
			_curPos = CursorPosition.AtStart;
			_indexer = Indexers[_kind];
			Clear();
		}

		protected override int NumItems
		{
			get
			{
				IVirtualDictionary dict = _mgr.Dictionary;
				FileDef fd = dict.GetFileDef();
				switch (_kind)
				{
					case 0:
						return 1;
					case 1:
						return fd.NumHeaders;
					case 2:
						return fd.NumRecords;
					case 3:
						return fd.NumAltKeys;
					case 4:
						return fd.NumFields;
					default:
						_items.Clear();
						for (int num = 1; num <= fd.NumFields; num++)
						{
							for (int item = 1; item <= dict.GetFieldDef(num).NumItems; item++)
							{
								_items.Add(new int[] { num, item });
							}
						}
						return _items.Count;
				}
			}
		}

		protected override bool GetRowBuffer(bool nav)
		{
			if (!nav) return false;
			IVirtualDictionary dict = _mgr.Dictionary;
			int fileId = _mgr.FileBuffer.GetInt32(_numFileID);
			switch (_kind)
			{
				case 0:
					FileDef fd = dict.GetFileDef();
					fd.FileID = fileId;
					// A data file's row names the data file itself, which is what its tables are
					// named after.
					if ((bool)((object[])_mgr.FileBuffer["TAG"])[1])
						fd.FileName = (string)_mgr.FileBuffer["FULLNAME"];
					InternalBufferObject = fd;
					break;
				case 1:
					HeadDef hd = dict.GetHeadDef(_curIndex);
					hd.FileID = fileId;
					hd.HeaderID = _curIndex;
					InternalBufferObject = hd;
					break;
				case 2:
					RecordDef rd = dict.GetRecordDef(_curIndex);
					rd.FileID = fileId;
					rd.RecordID = _curIndex;
					InternalBufferObject = rd;
					break;
				case 3:
					KeyDef kd = dict.GetKeyDef(_curIndex);
					kd.FileID = fileId;
					kd.KeyID = _curIndex;
					InternalBufferObject = kd;
					break;
				case 4:
					FieldDef fld = dict.GetFieldDef(_curIndex);
					fld.FileId = fileId;
					fld.FieldId = _curIndex;
					InternalBufferObject = fld;
					break;
				default:
					int[] pos = (int[])_items[_curIndex - 1];
					ItemAlpha ia = dict.GetItemAlpha(pos[0], pos[1]);
					ia.FileID = fileId;
					ia.FieldID = pos[0];
					ia.ID = pos[1];
					InternalBufferObject = ia;
					break;
			}
			return true;
		}
	}
}
