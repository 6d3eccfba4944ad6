// Stand-in for the record manager and dictionary reader of tsdb.dll, the product's native data
// engine, which the record layer (Sage.Data.CRE.Transactional) calls as Module.tsio_* and by the
// short Xio names. The engine is not in the tree; this one keeps a store of its own in SQLite
// (Mono.Data.Sqlite) and knows nothing of the native file format.
//
// Layout: a data folder is a directory. A data file is opened by its gateway name
// <dir>/<NAME>.<EXT>, an empty marker; its store is the SQLite file <dir>/PVData/<NAME>_<EXT>/<EXT>.dct,
// which holds the file's dictionary (tables FILE_DEFS, HEAD_DEFS, RECORD_DEFS, KEY_DEFS,
// FIELD_DEFS, ITEM_ALPHAS, SECURE_DEFS, AUTH_DEFS, columns named as the dictionary fields), one
// table R<n> per record type and H<n> per header (column F<field number> per field), and one
// index per active alternate key (K<key number>; the primary key, the record's leading
// NUM_KEY_FIELDS fields, is a unique index P<n>). A name ending in .dct is opened as a store
// directly, so a dictionary alone is the same kind of file without records.
// Handles: a folder handle is an id into the table of open folders; file numbers are global, so
// the Tsio calls, which take no folder, reach the same open files. Records are navigated by the
// key's field values, then by row id. Statuses: 0 ok, 3 file not open, 4 key value not found,
// 5 duplicate key, 6 invalid key number, 8 no current record, 9 end of file, 12 file missing,
// 39 no transaction, 59 file exists, 84 record locked by another file handle.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Mono.Data.Sqlite;

namespace tsdb
{
    public class Engine
    {
        public const short OK = 0, FILE_NOT_OPEN = 3, KEY_NOT_FOUND = 4, DUPLICATE_KEY = 5, INVALID_KEY = 6,
            NO_CURRENT = 8, END_OF_FILE = 9, FILE_MISSING = 12, NO_TRANSACTION = 39, FILE_EXISTS = 59, RECORD_LOCKED = 84;

        private class Store { public SqliteConnection Con; public int Refs; public string Path; public Dictionary<int, Type> Types = new Dictionary<int, Type>(); }
        private class Buffer { public Dictionary<int, object> Values = new Dictionary<int, object>(); public Dictionary<int, object> Row; public long Pos; public int Edge; public Func<bool> Filter; }
        private class OpenFile { public int Folder; public Store Store; public int Group; public Dictionary<string, Buffer> Buffers = new Dictionary<string, Buffer>(); public Dictionary<int, int> Rls = new Dictionary<int, int>(); }

        private static readonly Dictionary<int, string> folders = new Dictionary<int, string>();
        private static readonly Dictionary<string, Store> stores = new Dictionary<string, Store>(StringComparer.OrdinalIgnoreCase);
        private static readonly Dictionary<int, OpenFile> files = new Dictionary<int, OpenFile>();
        private static readonly Dictionary<string, int> locks = new Dictionary<string, int>();
        private static readonly Dictionary<int, List<Store>> transactions = new Dictionary<int, List<Store>>();
        private static int lastFolder, lastFile, lastGroup;

        #region folders, files, transaction groups

        public static int xio_open_folder(string root, out IntPtr handle)
        {
            handle = IntPtr.Zero;
            if (!Directory.Exists(root)) return FILE_MISSING;
            folders[++lastFolder] = root;
            handle = (IntPtr)lastFolder;
            return OK;
        }

        public static unsafe int xio_close_folder(void* folder)
        {
            int id = (int)(IntPtr)folder;
            foreach (int f in files.Where(p => p.Value.Folder == id).Select(p => p.Key).ToList()) tsio_cls_file((short)f);
            folders.Remove(id);
            return OK;
        }

        /// <summary>A name ending in .dct is a store; any other is a gateway whose store is under PVData.</summary>
        public static string StorePath(string filename)
        {
            if (filename.EndsWith(".dct", StringComparison.OrdinalIgnoreCase)) return filename;
            string ext = Path.GetExtension(filename).TrimStart('.');
            return Path.Combine(Path.Combine(Path.GetDirectoryName(filename), "PVData"), Path.GetFileName(filename).Replace('.', '_'), ext + ".dct");
        }

        public static unsafe int xio_open_file(void* folder, string filename, short group, out short fileNum)
        {
            fileNum = 0;
            string path = Path.GetFullPath(StorePath(filename));
            if (!File.Exists(path)) return FILE_MISSING;
            Store s;
            if (!stores.TryGetValue(path, out s))
            {
                s = new Store { Con = new SqliteConnection("Data Source=" + path), Path = path };
                s.Con.Open();
                stores[path] = s;
            }
            s.Refs++;
            files[++lastFile] = new OpenFile { Folder = (int)(IntPtr)folder, Store = s, Group = group };
            fileNum = (short)lastFile;
            return OK;
        }

        public static short tsio_opn_file(string filename, short group, out short fileNum)
        {
            unsafe { return (short)xio_open_file(null, filename, group, out fileNum); }
        }

        /// <summary>File numbers are not reused, so one already closed (e.g. with its folder) closes again as OK.</summary>
        public static short tsio_cls_file(short fileNum)
        {
            OpenFile f;
            if (!files.TryGetValue(fileNum, out f)) return OK;
            foreach (string k in locks.Where(p => p.Value == fileNum).Select(p => p.Key).ToList()) locks.Remove(k);
            files.Remove(fileNum);
            if (--f.Store.Refs == 0)
            {
                f.Store.Con.Dispose();
                stores.Remove(f.Store.Path);
            }
            return OK;
        }

        public static unsafe int xio_close_file(void* folder, short fileNum) { return tsio_cls_file(fileNum); }

        /// <summary>
        /// Copies the dictionary into a new store for the gateway name, stamps the file code and
        /// language, makes the record, header and key tables, and writes the gateway marker. A
        /// dictionary name without a directory is looked for in the folder.
        /// </summary>
        public static unsafe int xio_create_file(void* folder, string filename, string dictname, int languageID, int fileCode)
        {
            string store = StorePath(filename);
            if (File.Exists(store)) return FILE_EXISTS;
            string root;
            if (!Path.IsPathRooted(dictname) && folders.TryGetValue((int)(IntPtr)folder, out root)) dictname = Path.Combine(root, dictname);
            if (!File.Exists(dictname)) return FILE_MISSING;
            Directory.CreateDirectory(Path.GetDirectoryName(store));
            File.Copy(dictname, store);
            File.WriteAllText(filename, "");
            using (var con = new SqliteConnection("Data Source=" + store))
            {
                con.Open();
                Exec(con, "UPDATE FILE_DEFS SET FILE_CODE = @p0, LANGUAGE_ID = @p1, FILENAME = @p2", fileCode, languageID, Path.GetFileName(filename));
                foreach (var r in All(con, "RECORD_DEFS"))
                {
                    int n = Convert.ToInt32(r["RECORD_ID"]), start = Convert.ToInt32(r["START_FIELD"]), count = Convert.ToInt32(r["NUM_FIELDS"]);
                    Exec(con, string.Format("CREATE TABLE R{0} ({1})", n, Columns(start, count)));
                    Exec(con, string.Format("CREATE UNIQUE INDEX P{0} ON R{0} ({1})", n, Columns(start, Convert.ToInt32(r["NUM_KEY_FIELDS"]))));
                }
                foreach (var h in All(con, "HEAD_DEFS"))
                    Exec(con, string.Format("CREATE TABLE H{0} ({1})", h["HEADER_ID"], Columns(Convert.ToInt32(h["START_FIELD"]), Convert.ToInt32(h["NUM_FIELDS"]))));
                foreach (var k in All(con, "KEY_DEFS"))
                    Exec(con, KeyIndex(k));
            }
            return OK;
        }

        /// <summary>Copies a template store (a data file with its dictionary) to a new gateway name.</summary>
        public static int xio_copy_file(string source, string filename, bool overwrite)
        {
            string store = StorePath(filename);
            Directory.CreateDirectory(Path.GetDirectoryName(store));
            File.Copy(source, store, overwrite);
            File.WriteAllText(filename, "");
            return OK;
        }

        public static short tsio_add_transaction_group() { return (short)++lastGroup; }

        public static short tsio_remove_transaction_group(short group, bool commit)
        {
            if (tsio_is_in_transaction(group)) EndTransaction(group, commit ? "COMMIT" : "ROLLBACK");
            return OK;
        }

        public static bool tsio_is_in_transaction(short group) { return transactions.ContainsKey(group); }

        public static short tsio_start_transaction(bool exclusive, short group)
        {
            if (!transactions.ContainsKey(group)) transactions[group] = new List<Store>();
            return OK;
        }

        public static short tsio_commit_transaction(bool exclusive, short group) { return EndTransaction(group, "COMMIT"); }
        public static short tsio_rollback_transaction(bool exclusive, short group) { return EndTransaction(group, "ROLLBACK"); }
        public static unsafe int xio_start_transaction(void* folder, short group) { return tsio_start_transaction(false, group); }
        public static unsafe int xio_commit_transaction(void* folder, short group) { return tsio_commit_transaction(false, group); }
        public static unsafe int xio_rollback_transaction(void* folder, short group) { return tsio_rollback_transaction(false, group); }

        private static short EndTransaction(short group, string end)
        {
            List<Store> begun;
            if (!transactions.TryGetValue(group, out begun)) return NO_TRANSACTION;
            foreach (Store s in begun) Exec(s.Con, end);
            transactions.Remove(group);
            return OK;
        }

        /// <summary>The first write of a file in a group's transaction begins one on its store.</summary>
        private static void Writing(OpenFile f)
        {
            List<Store> begun;
            if (transactions.TryGetValue(f.Group, out begun) && !begun.Contains(f.Store))
            {
                Exec(f.Store.Con, "BEGIN");
                begun.Add(f.Store);
            }
        }

        #endregion

        #region dictionary

        /// <summary>Writes dictionary rows (column name to value) into a table of a store, making both as needed.</summary>
        public static int xio_put_defs(string filename, string table, IList<IDictionary<string, object>> rows)
        {
            if (rows.Count == 0) return OK;
            using (var con = new SqliteConnection("Data Source=" + filename))
            {
                con.Open();
                var cols = rows[0].Keys.ToList();
                Exec(con, string.Format("CREATE TABLE IF NOT EXISTS {0} ({1})", table, string.Join(", ", cols)));
                string sql = string.Format("INSERT INTO {0} ({1}) VALUES ({2})", table, string.Join(", ", cols), string.Join(", ", cols.Select((c, i) => "@p" + i)));
                foreach (var row in rows) Exec(con, sql, cols.Select(c => row[c]).ToArray());
            }
            return OK;
        }

        /// <summary>The dictionary row of a table whose columns equal the given name/value pairs; null when none.</summary>
        public static IDictionary<string, object> xio_get_def(short fileNum, string table, params object[] where)
        {
            OpenFile f;
            if (!files.TryGetValue(fileNum, out f) || !TableExists(f.Store.Con, table)) return null;
            string cond = where.Length == 0 ? "" : " WHERE " + string.Join(" AND ", Enumerable.Range(0, where.Length / 2).Select(i => where[2 * i] + " = @p" + i));
            return Rows(f.Store.Con, "SELECT * FROM " + table + cond + " LIMIT 1", Enumerable.Range(0, where.Length / 2).Select(i => where[2 * i + 1]).ToArray()).FirstOrDefault();
        }

        /// <summary>The CLR type of a field, from its FIELD_TYPE, BYTES, NUMERIC_SIGNED and NUMERIC_DECIMAL_PLACES.</summary>
        public static Type xio_field_type(short fileNum, int fieldNum)
        {
            Type t;
            var types = files[fileNum].Store.Types;
            if (!types.TryGetValue(fieldNum, out t)) types[fieldNum] = t = FieldType(xio_get_def(fileNum, "FIELD_DEFS", "FIELD_ID", fieldNum));
            return t;
        }

        private static Type FieldType(IDictionary<string, object> d)
        {
            if (d == null) return typeof(int);
            bool signed = Convert.ToBoolean(d["NUMERIC_SIGNED"]);
            switch (Convert.ToString(d["FIELD_TYPE"]))
            {
                case "X_ALPHA": case "X_PHONE": return typeof(string);
                case "X_SOCSEC": return typeof(uint);
                case "X_NUMERIC":
                    if (Convert.ToInt32(d["NUMERIC_DECIMAL_PLACES"]) > 0) return typeof(double);
                    switch (Convert.ToInt32(d["BYTES"]))
                    {
                        case 1: return signed ? typeof(sbyte) : typeof(byte);
                        case 2: return signed ? typeof(short) : typeof(ushort);
                        default: return signed ? typeof(int) : typeof(uint);
                    }
                case "X_RADIO": case "X_LIST": case "X_COMBO": return typeof(short);
                case "X_DATE": case "X_TIME": return typeof(DateTime);
                case "X_BINARY": return typeof(byte[]);
                case "X_CHECKBOX": return typeof(bool);
                default: return typeof(int);
            }
        }

        #endregion

        #region record buffers

        /// <summary>kind 'R' is a record type, 'H' a header.</summary>
        public static object xio_get_field(short fileNum, char kind, short num, int fieldNum)
        {
            Type t = xio_field_type(fileNum, fieldNum);
            object v;
            return Buf(files[fileNum], kind, num).Values.TryGetValue(fieldNum, out v) ? ToClr(v, t) : Default(fileNum, fieldNum, t);
        }

        public static int xio_put_field(short fileNum, char kind, short num, int fieldNum, object value)
        {
            Buf(files[fileNum], kind, num).Values[fieldNum] = ToClr(value, xio_field_type(fileNum, fieldNum));
            return OK;
        }

        public static int xio_set_filter(short fileNum, short recNum, Func<bool> accept)
        {
            OpenFile f;
            if (!files.TryGetValue(fileNum, out f)) return FILE_NOT_OPEN;
            Buf(f, 'R', recNum).Filter = accept;
            return OK;
        }

        public static unsafe int xio_clear_filter(void* folder, short fileNum, short recNum) { return xio_set_filter(fileNum, recNum, null); }
        public static short tsio_clear_filter(short fileNum, short recNum) { return (short)xio_set_filter(fileNum, recNum, null); }

        private static Buffer Buf(OpenFile f, char kind, short num)
        {
            Buffer b;
            if (!f.Buffers.TryGetValue(kind.ToString() + num, out b)) f.Buffers[kind.ToString() + num] = b = new Buffer();
            return b;
        }

        private static object Default(short fileNum, int fieldNum, Type t)
        {
            if (t == typeof(string)) return "";
            if (t == typeof(byte[])) return new byte[0];
            if (t == typeof(short)) return Convert.ToInt16(xio_get_def(fileNum, "FIELD_DEFS", "FIELD_ID", fieldNum)["INITIAL_VALUE"]);
            return t == typeof(DateTime) ? DateTime.MinValue : Activator.CreateInstance(t);
        }

        private static object ToClr(object v, Type t)
        {
            if (v == null || v is DBNull) return null;
            if (t == typeof(DateTime) && v is string) return DateTime.Parse((string)v, System.Globalization.CultureInfo.InvariantCulture);
            if (t == typeof(byte[])) return v;
            return Convert.ChangeType(v, t, System.Globalization.CultureInfo.InvariantCulture);
        }

        private static object ToStore(object v)
        {
            if (v is DateTime) return ((DateTime)v).ToString("yyyy-MM-dd HH:mm:ss.fff");
            if (v is bool) return (bool)v ? 1 : 0;
            if (v is uint || v is ushort || v is byte || v is sbyte) return Convert.ToInt64(v);
            return v;
        }

        #endregion

        #region records

        private enum Op { First, Last, Next, Previous, EQ, GE, GT, Current }

        public static unsafe int xio_rd_first(void* folder, short f, short r, short key, bool doLock) { return Fetch(f, r, key, Op.First, doLock); }
        public static unsafe int xio_rd_last(void* folder, short f, short r, short key, bool doLock) { return Fetch(f, r, key, Op.Last, doLock); }
        public static unsafe int xio_rd_next(void* folder, short f, short r, short key, bool doLock) { return Fetch(f, r, key, Op.Next, doLock); }
        public static unsafe int xio_rd_previous(void* folder, short f, short r, short key, bool doLock) { return Fetch(f, r, key, Op.Previous, doLock); }
        public static unsafe int xio_rd_equal(void* folder, short f, short r, short key, bool doLock) { return Fetch(f, r, key, Op.EQ, doLock); }
        public static unsafe int xio_rd_ge(void* folder, short f, short r, short key, bool doLock) { return Fetch(f, r, key, Op.GE, doLock); }
        public static unsafe int xio_rd_gt(void* folder, short f, short r, short key, bool doLock) { return Fetch(f, r, key, Op.GT, doLock); }
        public static unsafe int xio_rd_current(void* folder, short f, short r, short key, bool doLock) { return Fetch(f, r, key, Op.Current, doLock); }
        public static short tsio_rd_first(short f, short r, short key, short doLock) { return (short)Fetch(f, r, key, Op.First, doLock != 0); }
        public static short tsio_rd_next(short f, short r, short key, short doLock) { return (short)Fetch(f, r, key, Op.Next, doLock != 0); }
        public static short tsio_rd_previous(short f, short r, short key, short doLock) { return (short)Fetch(f, r, key, Op.Previous, doLock != 0); }
        public static short tsio_rd_last(short f, short r, short key, short doLock) { return (short)Fetch(f, r, key, Op.Last, doLock != 0); }
        public static short tsio_rd_record(short f, short r, short key, short doLock) { return (short)Fetch(f, r, key, Op.EQ, doLock != 0); }
        public static short tsio_rd_ge(short f, short r, short key, short doLock) { return (short)Fetch(f, r, key, Op.GE, doLock != 0); }
        public static short tsio_rd_gt(short f, short r, short key, short doLock) { return (short)Fetch(f, r, key, Op.GT, doLock != 0); }
        public static short tsio_rd_current(short f, short r, short key, short doLock) { return (short)Fetch(f, r, key, Op.Current, doLock != 0); }

        /// <summary>
        /// Key 0 is the record's leading NUM_KEY_FIELDS fields, key n the alternate key n of this
        /// record type while its index is active, key -1 the row order. First/Last/Next/Previous
        /// move in key order from the current record (Next/Previous with none act as First/Last; a
        /// move off either end leaves none);
        /// EQ/GE/GT search by the buffer's key values.
        /// A record the pushed-down filter rejects is stepped over.
        /// </summary>
        private static int Fetch(short fileNum, short recNum, short key, Op op, bool doLock)
        {
            OpenFile f;
            if (!files.TryGetValue(fileNum, out f)) return FILE_NOT_OPEN;
            Buffer b = Buf(f, 'R', recNum);
            int[] keyFields = KeyFields(fileNum, f, recNum, key);
            if (keyFields == null) return INVALID_KEY;
            string cols = string.Join(", ", keyFields.Select(n => "F" + n).Concat(new[] { "rowid" }));
            string table = "R" + recNum;
            while (true)
            {
                string sql;
                object[] args;
                Dictionary<int, object> from = op == Op.EQ || op == Op.GE || op == Op.GT ? b.Values.ToDictionary(p => p.Key, p => ToStore(p.Value)) : b.Row;
                object[] keyVals = keyFields.Select(n => from != null && from.ContainsKey(n) ? from[n] : ToStore(Default(fileNum, n, xio_field_type(fileNum, n)))).ToArray();
                string keyCols = string.Join(", ", keyFields.Select(n => "F" + n));
                string keyArgs = string.Join(", ", keyFields.Select((n, i) => "@p" + i));
                bool desc = op == Op.Last || op == Op.Previous;
                switch (op)
                {
                    case Op.First: case Op.Last: sql = ""; args = new object[0]; break;
                    case Op.Current:
                        if (b.Pos == 0) return NO_CURRENT;
                        sql = "WHERE rowid = @p0"; args = new object[] { b.Pos }; break;
                    case Op.Next: case Op.Previous:
                        if (b.Edge == (desc ? -1 : 1)) return END_OF_FILE;
                        if (b.Row == null) { sql = ""; args = new object[0]; break; }
                        sql = string.Format("WHERE ({0}) {1} ({2})", cols, desc ? "<" : ">", string.Join(", ", keyFields.Select((n, i) => "@p" + i).Concat(new[] { "@p" + keyFields.Length })));
                        args = keyVals.Concat(new object[] { b.Pos }).ToArray(); break;
                    default:
                        sql = keyFields.Length == 0 ? "" : string.Format("WHERE ({0}) {1} ({2})", keyCols, op == Op.EQ ? "=" : op == Op.GE ? ">=" : ">", keyArgs);
                        args = keyVals; break;
                }
                string order = string.Join(", ", cols.Split(',').Select(c => c.Trim() + (desc ? " DESC" : "")));
                var row = Rows(f.Store.Con, string.Format("SELECT rowid, * FROM {0} {1} ORDER BY {2} LIMIT 1", table, sql, order), args).FirstOrDefault();
                // A move that runs off an end leaves no current record, before the first or after
                // the last: Next then fetches the first record and Previous the last, while a
                // further move past that end fails again.
                if (row == null && op <= Op.Previous) { b.Row = null; b.Pos = 0; b.Edge = desc ? -1 : 1; }
                if (row == null) return op == Op.EQ ? KEY_NOT_FOUND : op == Op.Current ? NO_CURRENT : END_OF_FILE;
                long pos = Convert.ToInt64(row["rowid"]);
                int holder;
                if (doLock && locks.TryGetValue(f.Store.Path + "|" + table + "|" + pos, out holder) && holder != fileNum) return RECORD_LOCKED;
                b.Pos = pos;
                b.Edge = 0;
                b.Row = row.Where(p => p.Key.StartsWith("F")).ToDictionary(p => int.Parse(p.Key.Substring(1)), p => p.Value);
                b.Values = new Dictionary<int, object>(b.Row);
                if (b.Filter != null && op != Op.Current && !b.Filter())
                {
                    if (op == Op.EQ) return KEY_NOT_FOUND;
                    op = desc ? Op.Previous : Op.Next;
                    continue;
                }
                if (doLock) locks[f.Store.Path + "|" + table + "|" + pos] = fileNum;
                return OK;
            }
        }

        private static int[] KeyFields(short fileNum, OpenFile f, short recNum, short key)
        {
            if (key < 0) return new int[0];
            if (key == 0)
            {
                var r = xio_get_def(fileNum, "RECORD_DEFS", "RECORD_ID", recNum);
                if (r == null) return null;
                int start = Convert.ToInt32(r["START_FIELD"]);
                return Enumerable.Range(start, Convert.ToInt32(r["NUM_KEY_FIELDS"])).ToArray();
            }
            var k = xio_get_def(fileNum, "KEY_DEFS", "KEY_ID", key);
            if (k == null || Convert.ToInt32(k["RECORD_NUM"]) != recNum || !IndexExists(f.Store.Con, "K" + key)) return null;
            return Enumerable.Range(1, Convert.ToInt32(k["NUM_FIELDS"])).Select(i => Convert.ToInt32(k["FIELD_NUM_" + i])).ToArray();
        }

        public static unsafe int xio_init_record(void* folder, short f, short r) { return tsio_init_record(f, r); }

        /// <summary>Fills the buffer with each field's default and leaves no current record.</summary>
        public static short tsio_init_record(short fileNum, short recNum)
        {
            OpenFile f;
            if (!files.TryGetValue(fileNum, out f)) return FILE_NOT_OPEN;
            Buffer b = Buf(f, 'R', recNum);
            b.Values.Clear();
            b.Row = null;
            b.Pos = 0;
            b.Edge = 0;
            return OK;
        }

        public static int xio_insert(short fileNum, short recNum) { return Write(fileNum, recNum, true); }
        public static int xio_update(short fileNum, short recNum) { return Write(fileNum, recNum, false); }

        private static int Write(short fileNum, short recNum, bool insert)
        {
            OpenFile f;
            if (!files.TryGetValue(fileNum, out f)) return FILE_NOT_OPEN;
            Buffer b = Buf(f, 'R', recNum);
            var r = xio_get_def(fileNum, "RECORD_DEFS", "RECORD_ID", recNum);
            if (r == null) return INVALID_KEY;
            if (!insert && b.Pos == 0) return NO_CURRENT;
            if (!insert && Locked(f, fileNum, "R" + recNum, b.Pos)) return RECORD_LOCKED;
            int[] nums = Enumerable.Range(Convert.ToInt32(r["START_FIELD"]), Convert.ToInt32(r["NUM_FIELDS"])).ToArray();
            object[] vals = nums.Select(n => ToStore(xio_get_field(fileNum, 'R', recNum, n))).ToArray();
            Writing(f);
            try
            {
                if (insert)
                {
                    Exec(f.Store.Con, string.Format("INSERT INTO R{0} ({1}) VALUES ({2})", recNum, string.Join(", ", nums.Select(n => "F" + n)), string.Join(", ", nums.Select((n, i) => "@p" + i))), vals);
                    b.Pos = Convert.ToInt64(Scalar(f.Store.Con, "SELECT last_insert_rowid()"));
                }
                else
                    Exec(f.Store.Con, string.Format("UPDATE R{0} SET {1} WHERE rowid = @p{2}", recNum, string.Join(", ", nums.Select((n, i) => "F" + n + " = @p" + i)), nums.Length), vals.Concat(new object[] { b.Pos }).ToArray());
            }
            catch (SqliteException e) when (e.ErrorCode == SQLiteErrorCode.Constraint)
            {
                return DUPLICATE_KEY;
            }
            b.Row = nums.Select((n, i) => new { n, v = vals[i] }).ToDictionary(p => p.n, p => p.v);
            return OK;
        }

        public static unsafe int xio_del_record(void* folder, short f, short r) { return tsio_del_record(f, r); }

        /// <summary>Deletes the current record; the position stays, so Next and Previous go on from it.</summary>
        public static short tsio_del_record(short fileNum, short recNum)
        {
            OpenFile f;
            if (!files.TryGetValue(fileNum, out f)) return FILE_NOT_OPEN;
            Buffer b = Buf(f, 'R', recNum);
            if (b.Pos == 0) return NO_CURRENT;
            if (Locked(f, fileNum, "R" + recNum, b.Pos)) return RECORD_LOCKED;
            Writing(f);
            Exec(f.Store.Con, string.Format("DELETE FROM R{0} WHERE rowid = @p0", recNum), b.Pos);
            locks.Remove(f.Store.Path + "|R" + recNum + "|" + b.Pos);
            return OK;
        }

        public static int xio_count(short fileNum, short recNum)
        {
            return Convert.ToInt32(Scalar(files[fileNum].Store.Con, "SELECT COUNT(*) FROM R" + recNum));
        }

        private static bool Locked(OpenFile f, short fileNum, string table, long pos)
        {
            int holder;
            return locks.TryGetValue(f.Store.Path + "|" + table + "|" + pos, out holder) && holder != fileNum;
        }

        public static unsafe int xio_lock_record(void* folder, short f, short r) { return tsio_lock_record(f, r); }

        public static short tsio_lock_record(short fileNum, short recNum)
        {
            OpenFile f;
            if (!files.TryGetValue(fileNum, out f)) return FILE_NOT_OPEN;
            Buffer b = Buf(f, 'R', recNum);
            if (b.Pos == 0) return NO_CURRENT;
            if (Locked(f, fileNum, "R" + recNum, b.Pos)) return RECORD_LOCKED;
            locks[f.Store.Path + "|R" + recNum + "|" + b.Pos] = fileNum;
            return OK;
        }

        public static unsafe int xio_unlock_all(void* folder, short f, short r) { return xio_unlock_records(f, r, 1); }

        /// <summary>Releases the locks this file handle holds on the record type's records.</summary>
        public static int xio_unlock_records(short fileNum, short recNum, int all)
        {
            OpenFile f;
            if (!files.TryGetValue(fileNum, out f)) return FILE_NOT_OPEN;
            string prefix = f.Store.Path + "|R" + recNum + "|";
            foreach (string k in locks.Where(p => p.Value == fileNum && p.Key.StartsWith(prefix)).Select(p => p.Key).ToList()) locks.Remove(k);
            return OK;
        }

        /// <summary>Record-level security policy for the whole file (xio_set_file_rls) or one authorization (xio_set_auth_rls), kept per file handle; the stand-in holds no user authorizations, so no record is hidden by it.</summary>
        public static unsafe int xio_set_file_rls(void* folder, short fileNum, int policy) { return xio_set_auth_rls(folder, fileNum, 0, policy); }

        public static unsafe int xio_set_auth_rls(void* folder, short fileNum, short auth, int policy)
        {
            OpenFile f;
            if (!files.TryGetValue(fileNum, out f)) return FILE_NOT_OPEN;
            if (auth != 0 && xio_get_def(fileNum, "AUTH_DEFS", "AUTH_ID", auth) == null) return INVALID_KEY;
            f.Rls[auth] = policy;
            return OK;
        }

        #endregion

        #region headers

        public static unsafe int xio_rd_header(void* folder, short f, short h, bool doLock) { return tsio_rd_header(f, h, (short)(doLock ? 1 : 0)); }
        public static unsafe int xio_free_header(void* folder, short f, short h) { return tsio_free_header(f, h); }
        public static int xio_wr_header(short f, short h) { return tsio_wr_header(f, h); }

        /// <summary>Reads the header row into its buffer; a header never written reads as defaults.</summary>
        public static short tsio_rd_header(short fileNum, short headNum, short doLock)
        {
            OpenFile f;
            if (!files.TryGetValue(fileNum, out f)) return FILE_NOT_OPEN;
            string id = f.Store.Path + "|H" + headNum + "|1";
            if (doLock != 0 && Locked(f, fileNum, "H" + headNum, 1)) return RECORD_LOCKED;
            var row = Rows(f.Store.Con, "SELECT * FROM H" + headNum + " WHERE rowid = 1", new object[0]).FirstOrDefault();
            Buf(f, 'H', headNum).Values = row == null ? new Dictionary<int, object>() : row.Where(p => p.Value != null && !(p.Value is DBNull)).ToDictionary(p => int.Parse(p.Key.Substring(1)), p => p.Value);
            if (doLock != 0) locks[id] = fileNum;
            return OK;
        }

        public static short tsio_free_header(short fileNum, short headNum)
        {
            if (!files.ContainsKey(fileNum)) return FILE_NOT_OPEN;
            int holder;
            string id = files[fileNum].Store.Path + "|H" + headNum + "|1";
            if (locks.TryGetValue(id, out holder) && holder == fileNum) locks.Remove(id);
            return OK;
        }

        public static short tsio_wr_header(short fileNum, short headNum)
        {
            OpenFile f;
            if (!files.TryGetValue(fileNum, out f)) return FILE_NOT_OPEN;
            if (Locked(f, fileNum, "H" + headNum, 1)) return RECORD_LOCKED;
            var h = xio_get_def(fileNum, "HEAD_DEFS", "HEADER_ID", headNum);
            if (h == null) return INVALID_KEY;
            int[] nums = Enumerable.Range(Convert.ToInt32(h["START_FIELD"]), Convert.ToInt32(h["NUM_FIELDS"])).ToArray();
            Writing(f);
            Exec(f.Store.Con, string.Format("INSERT OR REPLACE INTO H{0} (rowid, {1}) VALUES (1, {2})", headNum, string.Join(", ", nums.Select(n => "F" + n)), string.Join(", ", nums.Select((n, i) => "@p" + i))),
                nums.Select(n => ToStore(xio_get_field(fileNum, 'H', headNum, n))).ToArray());
            return OK;
        }

        #endregion

        #region keys

        public static unsafe int xio_activate_key(void* folder, short fileNum, short key) { return SetKey(fileNum, key, true); }
        public static unsafe int xio_deactivate_key(void* folder, short fileNum, short key) { return SetKey(fileNum, key, false); }

        private static int SetKey(short fileNum, short key, bool activate)
        {
            OpenFile f;
            if (!files.TryGetValue(fileNum, out f)) return FILE_NOT_OPEN;
            var k = xio_get_def(fileNum, "KEY_DEFS", "KEY_ID", key);
            if (k == null) return INVALID_KEY;
            Exec(f.Store.Con, activate ? KeyIndex(k).Replace("CREATE INDEX", "CREATE INDEX IF NOT EXISTS") : "DROP INDEX IF EXISTS K" + key);
            return OK;
        }

        public static unsafe int xio_is_key_active(void* folder, short fileNum, short key, out bool active)
        {
            OpenFile f;
            active = false;
            if (!files.TryGetValue(fileNum, out f)) return FILE_NOT_OPEN;
            if (xio_get_def(fileNum, "KEY_DEFS", "KEY_ID", key) == null) return INVALID_KEY;
            active = IndexExists(f.Store.Con, "K" + key);
            return OK;
        }

        private static string KeyIndex(IDictionary<string, object> k)
        {
            return string.Format("CREATE INDEX K{0} ON R{1} ({2})", k["KEY_ID"], k["RECORD_NUM"],
                string.Join(", ", Enumerable.Range(1, Convert.ToInt32(k["NUM_FIELDS"])).Select(i => "F" + k["FIELD_NUM_" + i])));
        }

        #endregion

        #region SQLite

        private static string Columns(int start, int count) { return string.Join(", ", Enumerable.Range(start, count).Select(n => "F" + n)); }

        private static List<Dictionary<string, object>> All(SqliteConnection con, string table)
        {
            return TableExists(con, table) ? Rows(con, "SELECT * FROM " + table, new object[0]) : new List<Dictionary<string, object>>();
        }

        private static bool TableExists(SqliteConnection con, string name) { return Convert.ToInt32(Scalar(con, "SELECT COUNT(*) FROM sqlite_master WHERE type = 'table' AND name = @p0", name)) > 0; }
        private static bool IndexExists(SqliteConnection con, string name) { return Convert.ToInt32(Scalar(con, "SELECT COUNT(*) FROM sqlite_master WHERE type = 'index' AND name = @p0", name)) > 0; }

        private static SqliteCommand Command(SqliteConnection con, string sql, object[] args)
        {
            var cmd = new SqliteCommand(sql, con);
            for (int i = 0; i < args.Length; i++) cmd.Parameters.AddWithValue("@p" + i, args[i] ?? DBNull.Value);
            return cmd;
        }

        private static void Exec(SqliteConnection con, string sql, params object[] args) { using (var cmd = Command(con, sql, args)) cmd.ExecuteNonQuery(); }
        private static object Scalar(SqliteConnection con, string sql, params object[] args) { using (var cmd = Command(con, sql, args)) return cmd.ExecuteScalar(); }

        private static List<Dictionary<string, object>> Rows(SqliteConnection con, string sql, object[] args)
        {
            var list = new List<Dictionary<string, object>>();
            using (var cmd = Command(con, sql, args))
            using (var rd = cmd.ExecuteReader())
                while (rd.Read()) list.Add(Enumerable.Range(0, rd.FieldCount).ToDictionary(i => rd.GetName(i), i => rd.GetValue(i)));
            return list;
        }

        #endregion
    }
}
