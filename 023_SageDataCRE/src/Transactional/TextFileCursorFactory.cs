/*
 * Serves cursors for registered text files. Files are keyed by table name without regard to case
 * and listed as tables of type TEXT_FILE. Each cursor request loads the file before wrapping it in
 * a TextFileCursor.
 */
using System.Collections;

namespace Sage.Data.CRE.Transactional
{
    internal class TextFileCursorFactory : ICursorFactory
    {
        private const string TableType = "TEXT_FILE";
        private IDataConnection _con;
        private Hashtable _files;

        public TextFileCursorFactory(IDataConnection con)
        {
            _con = con;
            _files = new Hashtable(CaseInsensitiveHashCodeProvider.Default, CaseInsensitiveComparer.Default);
        }

        public void Add(ITextFile textFile)
        {
            // Hashtable.Add throws on a second file whose table name differs only in case.
            _files.Add(textFile.TableName, textFile);
        }

        #region ICursorFactory implementation

        public TableSchemaInfo[] GetTables()
        {
            // One entry per registered file, in hash-table order.
            TableSchemaInfo[] ret = new TableSchemaInfo[_files.Count];
            var pos = 0;
            var e = _files.Keys.GetEnumerator();
            while (e.MoveNext())
            {
                ret[pos].TableName = ((string) e.Current);
                ret[pos].TableType = TableType;
                pos++;
            }
            return ret;
        }

        public IDataCursor CursorFactory(string tableName, string tableType, CursorMode mode, bool open_incompatible)
        {
            // Returns null for other table types or unknown names.
            if (tableType != TableType) return null;

            ITextFile file = _files[tableName] as ITextFile;
            if (file == null) return null;

            // The file is loaded on every cursor request, before the cursor wraps its Table.
            file.Load();
            return new TextFileCursor(_con, file);
        }

        public void Close()
        {
            // Drops the references only; the text files are not closed here.
            _files = null;
            _con = null;
        }

        #endregion
    }
}
