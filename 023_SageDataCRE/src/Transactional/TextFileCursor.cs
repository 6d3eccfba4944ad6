/*
 * Cursor over an in-memory text-file table that writes every change back to the file. Each insert,
 * delete or update is applied to the table, accepted, and then saved as a whole by the ITextFile.
 */
namespace Sage.Data.CRE.Transactional
{
    internal class TextFileCursor : DataTableCursor, IDataChange
    {
        private ITextFile file;

        public TextFileCursor(IDataConnection con, ITextFile textFile)
            : base(con, textFile.Table)
        {
            file = textFile;
        }

        #region IDataChange implementation

        public void Insert()
        {
            // Rows.Add enforces the table's primary key and throws on a duplicate before anything
            // is saved.
            file.Table.Rows.Add(RowBuffer.ItemArray);
            file.Table.AcceptChanges();
            file.Save();
        }

        public void Delete()
        {
            CurrentRow.Delete();
            // AcceptChanges right after Delete removes the row from the table before the save.
            file.Table.AcceptChanges();
            file.Save();
        }

        public void Update()
        {
            CurrentRow.ItemArray = RowBuffer.ItemArray;
            file.Table.AcceptChanges();
            file.Save();
        }

        #endregion
    }
}
