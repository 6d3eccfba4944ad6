/*
 * Reports a message of a given type at a grid row and column index, passing RowColumnException no
 * DataRow and DataRowAction.Nothing.
 */
using Sage.Data.AOF;
using System.Data;

namespace Sage.Windows.Forms.AOF
{
	public class GridRowColumnException : RowColumnException
	{
		private int _row = -1;
		private int _col = -1;
        public GridRowColumnException(int row, int col, string message, RowColumnException.MessageType type)
            : base(null, "", message, DataRowAction.Nothing, type)
        {
            _row = row;
            _col = col;
        }

		public int RowIndex
		{
			get{return this._row;}
		}
		public int ColIndex
		{
			get{return this._col;}
		}
	}
}
