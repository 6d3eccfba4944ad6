/*
 * Serves authorization definitions as cursor rows. For each file the file manager visits, the
 * dictionary's entries up to NumAuthDefs become rows, and BaseDataCursor supplies navigation and
 * filtering.
 */
using System.Data;

namespace Sage.Data.CRE.Transactional
{
	internal class AuthDefCursor : BaseDataCursor
	{
		public AuthDefCursor(IDataConnection con, IFileManager mgr) : base(typeof(AuthDef))
		{
			_state = CursorState.Open;
			_con = con;
			_mgr = mgr;
			_numFileID = _mgr.FileBuffer.FieldSchema.GetFieldNum("FILE_ID");
			_curIndex = 0;
			_endIndex = 0;
			_curPos = CursorPosition.AtStart;
			_indexer = "AUTH_ID";
			Clear();
		}

		protected override int NumItems
		{
			get { return _mgr.Dictionary.GetFileDef().NumAuthDefs; }
		}

		protected override bool GetRowBuffer(bool nav)
		{
			if (nav)
			{
				IVirtualDictionary dict = _mgr.Dictionary;
				// Stamps each fetched definition with the current file's FILE_ID and with its item
				// position as AuthID.
				AuthDef auth = dict.GetAuthDef(_curIndex);
				auth.FileID = _mgr.FileBuffer.GetInt32(_numFileID);
				auth.AuthID = _curIndex;
				this.InternalBufferObject = auth;
				return true;
			}
			return false;
		}
	}
}
