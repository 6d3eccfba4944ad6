/*
 * Builds and caches ADO.NET-style schema metadata from dictionary tables read through an
 * IDataBridge: a list of table names, an empty schema-table layout, and per-field schema rows with
 * list data. All lookups share the static _metaDataTables cache, whose keys start with the
 * bridge's DataFolder and an underscore so FlushCache can drop one folder at once. GetDataTables,
 * SetupTable and GetSchemaDetails first call AddToCache, which hooks bridge events that flush the
 * folder on refresh or when a table in _reloadTableList changes. SetupTable must run before
 * GetSchemaDetails, because it creates the _schemaMappings that GetSchemaDetails reads.
 */
namespace Sage.Data.CRE
{
    using System;
    using System.Collections;
    using System.Data;
    using System.IO;

    public class DataSchemaBuilder
    {
        /// <summary>
        /// Cache of dictionary DataTables plus the per-folder field replacement Hashtable; each key
        /// begins with "{DataFolder}_" so FlushCache can remove a single folder's entries by
        /// prefix.
        /// </summary>
        static Hashtable _metaDataTables = new Hashtable();

        /// <summary>
        /// Bridges whose events are already hooked, keyed by the bridge itself; the handlers remove
        /// the sender so the next AddToCache registers it again.
        /// </summary>
        static Hashtable _connectionCache = new Hashtable();

        public DataSchemaBuilder()
        {
        }

        /// <summary>
        /// Case-insensitive map from schema column to dictionary column; it stays null until the
        /// first SetupTable call fills it.
        /// </summary>
        private static Hashtable _schemaMappings = null;
        /// <summary>
        /// Upper-case names of dictionary tables read into the cache; a TableChanged event for any
        /// of them flushes the sender's folder. The set only grows.
        /// </summary>
        private static Hashtable _reloadTableList = new Hashtable();
        private static FieldDefinitionOverrides _fieldOverrides = new FieldDefinitionOverrides();

        private const string FIELD_REPLACEMENTHASH = "FieldReplacementHash";
        private const string ALREADY_PROCESSED = "AlreadyProcessed";
        private const string DATA_TABLE_NAMES = "DataTableNames";
        private const string SYSTEM_DCT_FILE_DEFS = "SYSTEM_DCT_FILE_DEFS";
        private const string SYSTEM_DCT_RECORD_DEFS = "SYSTEM_DCT_RECORD_DEFS";
        private const string SYSTEM_DCT_HEAD_DEFS = "SYSTEM_DCT_HEAD_DEFS";
        private const string NAM_TS_FILE_TYPES = "NAM_TS_FILE_TYPES";
        private const string CTL_TS_SECTIONS = "CTL_TS_SECTIONS";
        private const string FLD_TS_SECTIONS = "FLD_TS_SECTIONS";
        private const string FLD_STANDARD_FIELDS = "FLD_STANDARD_FIELDS";
        private const string FILE_ID = "FILE_ID";
        private const string RECORD_DESCRIPTION = "RECORD_DESCRIPTION";
        private const string HEADER_DESCRIPTION = "HEADER_DESCRIPTION";
        private const string RootName = "RootName";
        private const string RECORD_ID = "RECORD_ID";
        private const string HEADER_ID = "HEADER_ID";
        private const string FIELD_ID = "FIELD_ID";



        /// <summary>
        /// Returns a one-column table naming every record and header table, each name being a
        /// file's RootName followed by a fixed record or header description, upper-cased. The
        /// result is cached per DataFolder, so later calls return the same instance until a flush.
        /// </summary>
        public static DataTable GetDataTables(IDataBridge bridge)
        {
            //Makes sure the cache is refreshed.  This won't
            //cause any extra network traffic because we are
            //using the DataTransaction method of connecting
            //which doesn't actually connect to the server until
            //a method is called.
            DataSchemaBuilder.AddToCache(bridge);

            // This key has the DataFolder prefix, so FlushCache removes it with the folder's
            // other entries.
            string key = string.Format("{0}_{1}", bridge.DataFolder, DATA_TABLE_NAMES);
            if (_metaDataTables.Contains(key))
                return (DataTable)_metaDataTables[key];

            if (!bridge.ValidTableName(SYSTEM_DCT_FILE_DEFS))
                throw new SystemStoredProcedureException("Must be on a system connection to use this stored procedure.");

            //These belong to the system, and will be retrieved through
            //system connection.
            DataSchemaBuilder.CreateFieldReplacementHash(bridge);
            // The replacement hash is built just above so FixName can expand % references; the
            // NAM_TS_FILE_TYPES result is discarded and is fetched only to cache it and register
            // it for reload.
            DataTable fileTable = DataSchemaBuilder.GetTable(bridge, SYSTEM_DCT_FILE_DEFS, SYSTEM_DCT_FILE_DEFS);
            DataTable recordTable = DataSchemaBuilder.GetTable(bridge, SYSTEM_DCT_RECORD_DEFS, SYSTEM_DCT_RECORD_DEFS);
            DataTable headerTable = DataSchemaBuilder.GetTable(bridge, SYSTEM_DCT_HEAD_DEFS, SYSTEM_DCT_HEAD_DEFS);
            DataSchemaBuilder.GetTable(bridge, NAM_TS_FILE_TYPES, NAM_TS_FILE_TYPES);

            DataTable newNode = new DataTable();
            newNode.TableName = "TableNames";

            newNode.Columns.Add("TableNames", typeof(string));

            // Must run before the Select below, because it fills the RootName read in the loop and
            // may append extra rows for file types with several names.
            DataSchemaBuilder.ProcessFileTable(bridge, fileTable);

            // FILE_ID 0 rows are skipped and the rest sorted by FILE_ID, because the loop walks
            // recordTable and headerTable with forward-only cursors and assumes they are grouped
            // in the same ascending FILE_ID order.
            DataRow[] files = fileTable.Select(FILE_ID + " <> 0", FILE_ID);

            int recordRow = 0;
            int oldRecordRow = 0;
            int headerRow = 0;
            int lastFileId = 0;

            foreach (DataRow fileRow in files)
            {
                // Several file rows share a FILE_ID when ProcessWithTypes copied a row per extra
                // name; rewinding recordRow lists the same records again under the copy's
                // RootName, e.g. RootNames "XY_AAA_" and "XY_BBB_" with record "detail" give
                // XY_AAA_DETAIL and XY_BBB_DETAIL. Only the record cursor is rewound.
                if ((int)fileRow[FILE_ID] == lastFileId)
                    recordRow = oldRecordRow;

                oldRecordRow = recordRow;
                lastFileId = (int)fileRow[FILE_ID];

                string rootName = fileRow[RootName].ToString();

                while (recordRow < recordTable.Rows.Count && (int)fileRow[FILE_ID] == (int)recordTable.Rows[recordRow][FILE_ID])
                {
                    string rdescription = (string)recordTable.Rows[recordRow][RECORD_DESCRIPTION];
                    rdescription = DataSchemaBuilder.FixName(bridge, rdescription);
                    // Example: RootName "ABC_DEF_" and description "Open Items", fixed to
                    // "open_items", give "ABC_DEF_OPEN_ITEMS".
                    string tableName = string.Format("{0}{1}", rootName.ToUpper(), rdescription.ToUpper());

                    newNode.Rows.Add(new object[] { tableName });
                    recordRow++;
                }

                while (headerRow < headerTable.Rows.Count && (int)fileRow[FILE_ID] == (int)headerTable.Rows[headerRow][FILE_ID])
                {
                    string hdescription = (string)headerTable.Rows[headerRow][HEADER_DESCRIPTION];
                    hdescription = DataSchemaBuilder.FixName(bridge, hdescription);
                    string tableName = string.Format("{0}{1}", rootName.ToUpper(), hdescription.ToUpper());

                    newNode.Rows.Add(new object[] { tableName });
                    headerRow++;
                }
            }

            // Only the DefaultView is sorted; the Rows collection keeps insertion order.
            newNode.DefaultView.Sort = "TableNames";

            DataSchemaBuilder._metaDataTables.Add(key, newNode);

            return newNode;
        }

        /// <summary>
        /// Builds an empty schema table with the standard ADO.NET schema columns plus every column
        /// reported by GetFieldDefSchema. Only the very first call, across all bridges, records in
        /// _schemaMappings which dictionary column feeds each schema column; later calls reuse that
        /// mapping.
        /// </summary>
        public static DataTable SetupTable(IDataBridge bridge, string tableName)
        {
            //Makes sure the cache is refreshed.  This won't
            //cause any extra network traffic because we are
            //using the DataTransaction method of connecting
            //which doesn't actually connect to the server until
            //a method is called.
            DataSchemaBuilder.AddToCache(bridge);

            bool setup = false;

            if (DataSchemaBuilder._schemaMappings == null)
            {
                setup = true;
                // Keys compare without regard to case, so two names differing only in casing
                // collide and Add throws ArgumentException.
                DataSchemaBuilder._schemaMappings = new Hashtable(
                    CaseInsensitiveHashCodeProvider.Default, CaseInsensitiveComparer.Default);
            }

            DataTable schemaTable = new DataTable(tableName);

            // ADO.NET Schema Columns
            schemaTable.Columns.Add("ColumnName");
            if (setup)
                DataSchemaBuilder._schemaMappings.Add("ColumnName", "FIELD_NAME");

            schemaTable.Columns.Add("ColumnDescription");
            if (setup)
                DataSchemaBuilder._schemaMappings.Add("ColumnDescription", "FIELD_DESCRIPTION");

            schemaTable.Columns.Add("ColumnOrdinal", typeof(int));

            schemaTable.Columns.Add("ColumnSize", typeof(int));
            if (setup)
                DataSchemaBuilder._schemaMappings.Add("ColumnSize", "BYTES");

            schemaTable.Columns.Add("NumericPrecision", typeof(int));
            if (setup)
                DataSchemaBuilder._schemaMappings.Add("NumericPrecision", "FIELD_LENGTH");
            
            schemaTable.Columns.Add("NumericScale", typeof(int));
            if (setup)
                DataSchemaBuilder._schemaMappings.Add("NumericScale", "NUMERIC_DECIMAL_PLACES");

            schemaTable.Columns.Add("DataType", typeof(Type));
            schemaTable.Columns.Add("ProviderType", typeof(DbType));
            schemaTable.Columns.Add("IsLong", typeof(bool));
            schemaTable.Columns.Add("AllowDBNull", typeof(bool));
            schemaTable.Columns.Add("IsReadOnly", typeof(bool));
            schemaTable.Columns.Add("IsRowVersion", typeof(bool));

            // IsUnique and IsKeyColumn both come from PRIMARY_KEY_FIELD, so a primary key field is
            // reported as both.
            schemaTable.Columns.Add("IsUnique", typeof(bool));
            if (setup)
                DataSchemaBuilder._schemaMappings.Add("IsUnique", "PRIMARY_KEY_FIELD");

            schemaTable.Columns.Add("IsKeyColumn", typeof(bool));
            if (setup)
                DataSchemaBuilder._schemaMappings.Add("IsKeyColumn", "PRIMARY_KEY_FIELD");

            schemaTable.Columns.Add("IsAutoIncrement", typeof(bool));

            schemaTable.Columns.Add("BaseSchemaName");
            schemaTable.Columns.Add("BaseCatalogName");
            schemaTable.Columns.Add("BaseTableName");
            schemaTable.Columns.Add("BaseColumnName");
             if (setup)
                DataSchemaBuilder._schemaMappings.Add("BaseColumnName", "FIELD_DESCRIPTION");

            schemaTable.Columns.Add("ListData", typeof(DataSet));

            //Read-only Schema Columns
            DataTable fldCols = new DataTable();
            bridge.GetFieldDefSchema(fldCols);

            // Each dictionary column becomes a schema column of the same name and type, mapped
            // back to the source column named by its Caption, so GetSchemaDetails copies it
            // without per-column code.
            foreach (DataColumn column in fldCols.Columns)
            {
                schemaTable.Columns.Add(column.ColumnName, column.DataType);

                if (setup)
                    DataSchemaBuilder._schemaMappings.Add(column.ColumnName, column.Caption);
            }

            return schemaTable;
        }

        /// <summary>
        /// Returns CTL_TS_SECTIONS for the connection's DataFolder, scanning it on the first
        /// request only. It does not call AddToCache, so the cached entry is flushed only through
        /// hooks that other calls registered.
        /// </summary>
        public static DataTable GetSectionsTable(IDataBridge connection)
        {
            string dataFolder = connection.DataFolder;
            string key = string.Format("{0}_{1}", dataFolder, CTL_TS_SECTIONS);

            if (!DataSchemaBuilder._metaDataTables.Contains(key))
            {
                DataTable table = connection.ExecuteScan(DataSchemaBuilder.CTL_TS_SECTIONS, "", null, null, null, null, LockAction.NONE);
                DataSchemaBuilder._metaDataTables.Add(key, table);
                DataSchemaBuilder.AddToReloadTableList(DataSchemaBuilder.CTL_TS_SECTIONS);
            }

            return (DataTable)DataSchemaBuilder._metaDataTables[key];
        }

        /// <summary>
        /// Appends one schemaTable row per dictionary field of the named table, or only for
        /// fieldName when it is non-empty. Type "DATA" reads ZZ_DATA tables, with ZZ_DATA_X for
        /// field and alpha definitions; "SYSTEM" switches to the system connection; any other value
        /// is used directly as the table-name prefix.
        /// </summary>
        public static void GetSchemaDetails(DataTable schemaTable, string tablename, string type, string fieldName, IDataBridge dbConnection)
        {
            DataSchemaBuilder.AddToCache(dbConnection);

            string typeExt = "";

            if (type.ToUpper() == "DATA")
            {
                type = "ZZ_DATA";
                typeExt = "_X";
            }
            else if (type.ToUpper() == "SYSTEM")
            {
                dbConnection = dbConnection.GetSystemConnection();
            }

            string recordName = "";

            //Figures out the file id, and the recordName(tablename minus the "root"
            //sort of like RM_CU_Customer and Customer's the recordname.
            int fileId = DataSchemaBuilder.GetFileId(dbConnection, tablename, type, ref recordName);

            // Header, record and field definitions are scanned filtered by FILE_ID and cached per
            // file, while the alpha items table is scanned whole and cached under file id 0; with
            // "DATA" the field table is ZZ_DATA_X_DCT_FIELD_DEFS.
            DataTable headerTable = DataSchemaBuilder.GetTable(dbConnection, string.Format("{0}_headerTable", type.ToUpper()), string.Format("{0}_DCT_HEAD_DEFS", type.ToUpper()), fileId);
            DataTable recordTable = DataSchemaBuilder.GetTable(dbConnection, string.Format("{0}_recordTable", type.ToUpper()), string.Format("{0}_DCT_RECORD_DEFS", type.ToUpper()), fileId);
            DataTable fieldTable = DataSchemaBuilder.GetTable(dbConnection, string.Format("{0}_fieldTable", type.ToUpper()), string.Format("{0}{1}_DCT_FIELD_DEFS", type.ToUpper(), typeExt), fileId);
            DataTable alphaTable = DataSchemaBuilder.GetTable(dbConnection, string.Format("{0}_alphaTable", type.ToUpper()), string.Format("{0}{1}_DCT_ITEM_ALPHAS", type.ToUpper(), typeExt));

            DataSchemaBuilder.CreateFieldReplacementHash(dbConnection);

            // Descriptions are rewritten by FixName in place so they can be compared with
            // recordName below; the marker column keeps a cached table from being rewritten twice.
            DataSchemaBuilder.ProcessRecordTable(recordTable, dbConnection, DataSchemaBuilder.RECORD_DESCRIPTION);
            DataSchemaBuilder.ProcessRecordTable(headerTable, dbConnection, DataSchemaBuilder.HEADER_DESCRIPTION);

            DataRow[] records = recordTable.Select(string.Format("{0}={1} and {2}='{3}'", DataSchemaBuilder.FILE_ID, fileId, DataSchemaBuilder.RECORD_DESCRIPTION, recordName.Replace("'", "''")));
            DataRow[] headers = headerTable.Select(string.Format("{0}={1} and {2}='{3}'", DataSchemaBuilder.FILE_ID, fileId, DataSchemaBuilder.HEADER_DESCRIPTION, recordName.Replace("'", "''")));
            DataRow[] fields = null;


            // Exactly one match is needed, and a record match wins over a header match; zero or
            // several matches fall through to the server field list.
            if (records.Length == 1 || headers.Length == 1)
            {
                int num = -1;
                // The field filter uses CLASS_TYPE 2 with a RECORD_ID, or 1 with a HEADER_ID, as
                // CLASS_NUM.
                int classType = 2;

                if (records.Length == 1)
                {
                    num = (int)records[0][DataSchemaBuilder.RECORD_ID];
                    classType = 2;
                }
                else if (headers.Length == 1)
                {
                    num = (int)headers[0][DataSchemaBuilder.HEADER_ID];
                    classType = 1;
                }

                if (fieldName.Length > 0)
                {
                    fields = fieldTable.Select(string.Format("FILE_ID={0} and CLASS_TYPE={3} and CLASS_NUM={2} and FIELD_NAME='{1}'", fileId, fieldName.Replace("'", "''"), num, classType));
                }
                else
                {
                    fields = fieldTable.Select(string.Format("FILE_ID={0} and CLASS_TYPE={2} and CLASS_NUM={1}", fileId, num, classType));
                }
            }
            else
            {
                //Table probably wasn't defined, so we'll have to use reflection to get all
                //the fields defined on the server, and create a filter to filter down
                //the dct_field_defs to schema.
                ArrayList fieldList = dbConnection.GetFields(tablename);

                ArrayList alFilter = new ArrayList();

                foreach (ITSFieldInfo fieldInfo in fieldList)
                    alFilter.Add(string.Format("{1}={0}", fieldInfo.FieldNumber, DataSchemaBuilder.FIELD_ID));

                // Builds an OR list of the server's field numbers, e.g. fields 3 and 7 give
                // "FIELD_ID=3 OR FIELD_ID=7", then parenthesizes it so the FILE_ID and FIELD_NAME
                // conditions apply to every alternative.
                string filter = string.Join(" OR ", (string[])alFilter.ToArray(typeof(System.String)));

                if (fieldName.Length > 0)
                {
                    filter = string.Format("{2}={0} and ({1}) and FIELD_NAME='{3}'", fileId, filter, DataSchemaBuilder.FILE_ID, fieldName.Replace("'", "''"));
                }
                else
                {
                    filter = string.Format("{2}={0} and ({1})", fileId, filter, DataSchemaBuilder.FILE_ID);

                }

                fields = fieldTable.Select(filter);
            }

            // Runs before the rows are copied into schemaTable, so whatever ProcessRow changes on
            // them shows up in the schema.
            ProcessOverrides(tablename, fields);

            //Setup SchemaTable results
            int count = 0;

            if (fields != null)
            {
                foreach (DataRow fieldRow in fields)
                {
                    DataRow row = schemaTable.NewRow();
                    schemaTable.Rows.Add(row);

                    DbType dbType = DataSchemaBuilder.ToDbType(DataSchemaBuilder.GetDataType(fieldRow).FullName);

                    // Copies each mapped column, e.g. ColumnName from FIELD_NAME and ColumnSize
                    // from BYTES; the field row must have every source column named in
                    // _schemaMappings or the indexer throws.
                    foreach (string key in DataSchemaBuilder._schemaMappings.Keys)
                        row[key] = fieldRow[DataSchemaBuilder._schemaMappings[key].ToString()];

                    row["ColumnOrdinal"] = count++;
                    row["DataType"] = DataSchemaBuilder.GetDataType(fieldRow);
                    row["ProviderType"] = dbType;
                    row["IsLong"] = false;
                    // REQUIRED is inverted, so a required field disallows nulls; the cast needs a
                    // non-null boolean.
                    row["AllowDBNull"] = !((bool)fieldRow["REQUIRED"]);
                    row["IsReadOnly"] = false;
                    row["IsRowVersion"] = false;
                    row["IsAutoIncrement"] = false;
                    row["BaseSchemaName"] = tablename;
                    row["BaseCatalogName"] = "";
                    row["BaseTableName"] = tablename;

                    string fileIdValue = fieldRow[DataSchemaBuilder.FILE_ID].ToString();
                    string fieldIdValue = fieldRow[DataSchemaBuilder.FIELD_ID].ToString();
                    // Each field gets its own one-table DataSet of list items, empty when no alpha
                    // row has this FILE_ID and FIELD_ID.
                    DataTable tempListTable = new DataTable();
                    tempListTable.Columns.Add("FileId");
                    tempListTable.Columns.Add("FieldId");
                    tempListTable.Columns.Add("Id");
                    tempListTable.Columns.Add("Abbreviation");
                    tempListTable.Columns.Add("Description");

                    DataRow[] tempListRows = alphaTable.Select(string.Format("{2}={0} and {3}={1}", fileIdValue, fieldIdValue, DataSchemaBuilder.FILE_ID, DataSchemaBuilder.FIELD_ID));

                    // Values are copied by position into FileId, FieldId, Id, Abbreviation and
                    // Description; an alpha row with more than five values makes Rows.Add throw.
                    foreach (DataRow tempListRow in tempListRows)
                        tempListTable.Rows.Add(tempListRow.ItemArray);

                    DataSet tempListSet = new DataSet();
                    tempListSet.Tables.Add(tempListTable);

                    row["ListData"] = tempListSet;
                }
            }
        }

        /// <summary>
        /// Registers the bridge once and subscribes the static handlers; the bridge must implement
        /// IDataBridgeCacheManagement or the cast throws InvalidCastException.
        /// </summary>
        private static void AddToCache(IDataBridge bridge)
        {
            if (!DataSchemaBuilder._connectionCache.Contains(bridge))
            {
                DataSchemaBuilder._connectionCache.Add(bridge, bridge);
                ((IDataBridgeCacheManagement)bridge).ConnectionRefreshed += new ConnectionRefreshedHandler(bridge_ConnectionRefreshed);
                ((IDataBridgeCacheManagement)bridge).TableChanged += new TableChangedHandler(bridge_TableChanged);
            }
        }

        /// <summary>
        /// Builds, once per DataFolder, a Hashtable from "%code" and "%code.section" tokens to
        /// descriptions for FixName. If FLD_STANDARD_FIELDS is missing on the system connection or
        /// no sections table exists on the company connection, nothing is cached, and FixName then
        /// only normalizes spacing and case.
        /// </summary>
        private static void CreateFieldReplacementHash(IDataBridge connection)
        {
            IDataBridge systemConnection = connection.GetSystemConnection();
            string dataFolder = connection.DataFolder;
            string key = string.Format("{0}_{1}", dataFolder, DataSchemaBuilder.FIELD_REPLACEMENTHASH);


            // The company's FLD_TS_SECTIONS is preferred; without it CTL_TS_SECTIONS is read, and
            // the system's FLD_TS_SECTIONS entries are layered on top afterwards.
            string fldSectionsTableName = FLD_TS_SECTIONS;
            string systemSectionsTableName = FLD_TS_SECTIONS;

            //Check for table in company, if none then use system table.
            if (!connection.ValidTableName(fldSectionsTableName))
                fldSectionsTableName = CTL_TS_SECTIONS;


            if (!DataSchemaBuilder._metaDataTables.Contains(key) && systemConnection.ValidTableName(DataSchemaBuilder.FLD_STANDARD_FIELDS) && connection.ValidTableName(fldSectionsTableName))
            {
                Hashtable h = new Hashtable();

                //System since the standard fields tables are system tables.
                DataTable fldStandardFields = systemConnection.ExecuteScan(DataSchemaBuilder.FLD_STANDARD_FIELDS, "", null, null, null, null, LockAction.NONE);
                DataTable fldSections = connection.ExecuteScan(fldSectionsTableName, "", null, null, null, null, LockAction.NONE);

                // Example: FIELD_CODE "AB" gives key "%AB", and FLDCODE "AB" with SECTION 2 gives
                // "%AB.2"; Hashtable.Add throws ArgumentException on a repeated key, which stops
                // the build.
                foreach (DataRow row in fldStandardFields.Rows)
                    h.Add(string.Format("%{0}", row["FIELD_CODE"].ToString()), row["DESCRIPTION"]);

                foreach (DataRow row in fldSections.Rows)
                    h.Add(string.Format("%{0}.{1}", row["FLDCODE"], row["SECTION"]), row["CNDESC"]);


                //System section overrides, because sections could be
                //defined at the system level, and overridden into a
                //new company
                if (fldSectionsTableName != systemSectionsTableName)
                {
                    // Assigning through the indexer instead of Add lets a system section replace
                    // the company entry with the same key.
                    DataTable fldSystemSections = systemConnection.ExecuteScan(systemSectionsTableName, "", null, null, null, null, LockAction.NONE);

                    foreach (DataRow row in fldSystemSections.Rows)
                        h[string.Format("%{0}.{1}", row["FLDCODE"], row["SECTION"])] = row["CNDESC"];
                }

                DataSchemaBuilder._metaDataTables.Add(key, h);
                // All three source tables go on the reload list, so a change to any of them
                // flushes the folder and the hash is rebuilt on the next call.
                DataSchemaBuilder.AddToReloadTableList(DataSchemaBuilder.CTL_TS_SECTIONS);
                DataSchemaBuilder.AddToReloadTableList(DataSchemaBuilder.FLD_STANDARD_FIELDS);
                DataSchemaBuilder.AddToReloadTableList(DataSchemaBuilder.FLD_TS_SECTIONS);
            }
        }

        /// <summary>
        /// Runs FixName over one description column in place; the ALREADY_PROCESSED marker column
        /// makes repeat calls no-ops on the same cached instance.
        /// </summary>
        private static void ProcessRecordTable(DataTable recordTable, IDataBridge dbConnection, string field)
        {
            if (recordTable.Columns.Contains(ALREADY_PROCESSED))
                return;

            foreach (DataRow row in recordTable.Rows)
                row[field] = DataSchemaBuilder.FixName(dbConnection, row[field].ToString());

            recordTable.Columns.Add(ALREADY_PROCESSED);
        }

        /// <summary>
        /// Adds and fills RootName and FILENAME, first with defaults from ProcessWithoutTypes,
        /// then, when the system connection has NAM_TS_FILE_TYPES, with per-name values that
        /// overwrite matching rows and append copies. The marker column stops a cached table from
        /// being processed, and rows appended, twice.
        /// </summary>
        private static void ProcessFileTable(IDataBridge dbConnection, DataTable fileTable)
        {
            if (fileTable.Columns.Contains(ALREADY_PROCESSED))
                return;

            if (!fileTable.Columns.Contains(RootName))
                fileTable.Columns.Add(RootName);

            DataTable nts_file_types = DataSchemaBuilder.GetTable(dbConnection.GetSystemConnection(), NAM_TS_FILE_TYPES, NAM_TS_FILE_TYPES);

            if (nts_file_types != null)
            {
                DataSchemaBuilder.ProcessWithoutTypes(dbConnection, fileTable);

                DataSchemaBuilder.ProcessWithTypes(dbConnection, fileTable, nts_file_types);
            }
            else
            {
                //File types won't exist for applications that don't define them
                DataSchemaBuilder.ProcessWithoutTypes(dbConnection, fileTable);
            }

            fileTable.Columns.Add(ALREADY_PROCESSED);
        }

        /// <summary>
        /// Example: APP_ABBR "ab", FILE_TYPE "c", FILE_DESCRIPTION "Def" give RootName "ABC_DEF_"
        /// and, if FILENAME is empty, one ending in "Def.ABC", which GetFileId matches for a table
        /// named "ABC_DEF_...".
        /// </summary>
        private static void ProcessWithoutTypes(IDataBridge dbConnection, DataTable fileTable)
        {
            foreach (DataRow row in fileTable.Rows)
            {
                if (row["FILENAME"] == null || row["FILENAME"].ToString().Length == 0)
                    row["FILENAME"] =
                        string.Format("z:\\zz\\{0}.{1}{2}", row["FILE_DESCRIPTION"], row["APP_ABBR"].ToString().ToUpper(), row["FILE_TYPE"].ToString().ToUpper());

                row[RootName] =
                    string.Format("{0}{1}_{2}_", row["APP_ABBR"].ToString().ToUpper(), row["FILE_TYPE"].ToString().ToUpper(), row["FILE_DESCRIPTION"].ToString().ToUpper());
            }
        }

        /// <summary>
        /// The first name is written onto the file row itself and each further name up to NUM_NAMES
        /// onto a copy. Copies go into a clone first because adding to fileTable.Rows while
        /// enumerating it would throw. Example: FILE_TYPE "xy" with NAME_0 "aaa" and NAME_1 "bbb"
        /// gives RootNames "XY_AAA_" and "XY_BBB_", both with the original FILE_ID.
        /// </summary>
        private static void ProcessWithTypes(IDataBridge dbConnection, DataTable fileTable, DataTable types)
        {
            DataTable newTable = fileTable.Clone();

            foreach (DataRow fileRow in fileTable.Rows)
            {
                DataRow nameRow = DataSchemaBuilder.GetNameRow(fileRow, types);

                if (nameRow != null)
                {
                    for (int i = 0; i < (int)nameRow["NUM_NAMES"]; i++)
                    {
                        string field = string.Format("NAME_{0}", i);

                        DataRow row = fileRow;

                        if (i != 0)
                            row = newTable.Rows.Add(fileRow.ItemArray);

                        row["FILENAME"] = string.Format("z:\\zz\\{0}.{1}", nameRow[field], nameRow["FILE_TYPE"].ToString().ToUpper());
                        row[RootName] = string.Format("{0}_{1}_", nameRow["FILE_TYPE"], nameRow[field]).ToUpper();
                    }
                }
            }

            foreach (DataRow newRow in newTable.Rows)
                fileTable.Rows.Add(newRow.ItemArray);
        }

        /// <summary>
        /// Replaces each % reference, meaning the text from % up to the next space or the end,
        /// through the folder's hash; a reference missing from the hash is deleted, since Replace
        /// with null removes it. Then spaces and hyphens become underscores and the result is
        /// lower-cased. Example: "%AB.2" mapped to "North Region" turns "%AB.2 Sales-Tax" into
        /// "north_region_sales_tax".
        /// </summary>
        private static string FixName(IDataBridge dbConnection, string name)
        {
            string key = string.Format("{0}_{1}", dbConnection.DataFolder, DataSchemaBuilder.FIELD_REPLACEMENTHASH);

            if (DataSchemaBuilder._metaDataTables.Contains(key))
            {
                int idx = name.IndexOf("%");
                Hashtable replacements = (Hashtable)DataSchemaBuilder._metaDataTables[key];

                while (idx != -1)
                {
                    string reference = name.Substring(idx, (name.IndexOf(" ", idx) != -1 ? name.IndexOf(" ", idx) - idx : name.Length - idx));
                    name = name.Replace(reference, (string)replacements[reference]);

                    idx = name.IndexOf("%");
                }
            }

            return name.Replace(" ", "_").Replace("-", "_").ToLower();
        }

        /// <summary>
        /// Strips a leading "System." and reads the DbType member of that name by reflection, e.g.
        /// "System.UInt16" gives DbType.UInt16 and "System.Byte[]" gives Binary; an unknown name
        /// makes GetField return null, and the failure is rethrown as DataException.
        /// </summary>
        private static DbType ToDbType(string type)
        {
            if (type.IndexOf("System.") == 0)
                type = type.Substring("System.".Length, type.Length - "System.".Length);

            Type dbTypes = typeof(DbType);

            try
            {
                //Cannot pass bytes, not defined in DbTypes.
                if (type.CompareTo("Char") == 0)
                    type = "Byte";
                else if (type.CompareTo("Byte[]") == 0)
                    type = "Binary";

                return (DbType)(dbTypes.GetField(type).GetValue(dbTypes));
            }
            catch (Exception exception)
            {
                throw new DataException(string.Format("Unsupported type: {0}.  Error: {1}", type.ToString(), exception.Message));
            }
        }

        /// <summary>
        /// Picks the .NET type from FIELD_TYPE; numerics with decimals become double, otherwise
        /// BYTES and NUMERIC_SIGNED decide, e.g. unsigned 2 bytes is ushort, and widths other than
        /// 1 and 2 give 32-bit integers. An unlisted FIELD_TYPE stays int, and the three casts at
        /// the top need non-null values even for non-numeric fields.
        /// </summary>
        private static Type GetDataType(DataRow row)
        {
            int decimalPlaces = (int)row["NUMERIC_DECIMAL_PLACES"];
            bool signed = (bool)row["NUMERIC_SIGNED"];
            int bytes = (int)row["BYTES"];

            Type type = typeof(int);

            switch ((string)row["FIELD_TYPE"])
            {
                case "X_ALPHA":
                case "X_PHONE":
                    type = typeof(string);
                    break;
                case "X_SOCSEC":
                    type = typeof(uint);
                    break;
                case "X_NUMERIC":
                    if (decimalPlaces > 0)
                    {
                        type = typeof(double);
                    }
                    else
                    {
                        switch (bytes)
                        {
                            case 1:
                                type = signed ? typeof(sbyte) : typeof(byte);
                                break;
                            case 2:
                                type = signed ? typeof(short) : typeof(ushort);
                                break;
                            case 4:
                            default:
                                type = signed ? typeof(int) : typeof(uint);
                                break;
                        }
                    }
                    break;
                case "X_RADIO":
                case "X_LIST":
                case "X_COMBO":
                    type = typeof(short);
                    break;
                case "X_DATE":
                case "X_TIME":
                    type = typeof(DateTime);
                    break;
                case "X_BINARY":
                    type = typeof(byte[]);
                    break;
                case "X_CHECKBOX":
                    type = typeof(bool);
                    break;
            }

            return type;
        }

        /// <summary>
        /// Looks up the lower-cased APP_ABBR+FILE_TYPE, e.g. "ab"+"c" finds 'abc'; returns null
        /// unless exactly one entry matches and it defines at least one name.
        /// </summary>
        private static DataRow GetNameRow(DataRow fileRow, DataTable types)
        {
            DataRow row = null;
            string find = string.Format("{0}{1}", fileRow["APP_ABBR"], fileRow["FILE_TYPE"]).ToLower();

            DataRow[] foundRows = types.Select(string.Format("FILE_TYPE='{0}'", find));

            if (foundRows.Length == 1 && (int)foundRows[0]["NUM_NAMES"] > 0)
                row = foundRows[0];

            return row;
        }

        private static DataTable GetTable(IDataBridge dbConnection, string name, string tableName)
        {
            return DataSchemaBuilder.GetTable(dbConnection, name, tableName, 0);
        }

        //(just a list to make sure that a there's no duplicates)
        private static void AddToReloadTableList(string tablename)
        {
            if (!_reloadTableList.Contains(tablename))
                _reloadTableList.Add(tablename, tablename);
        }

        /// <summary>
        /// Returns the table cached under "{DataFolder}_{name}_{fileId}", scanning on a miss,
        /// filtered by FILE_ID when fileId is non-zero. The name joins the reload list even when
        /// nothing is scanned; an unrecognised tableName returns null uncached, so later calls
        /// check again.
        /// </summary>
        private static DataTable GetTable(IDataBridge dbConnection, string name, string tableName, int fileId)
        {
            string key = string.Format("{0}_{1}_{2}", dbConnection.DataFolder, name, fileId);

            AddToReloadTableList(tableName);

            DataTable table = (DataTable)_metaDataTables[key];

            if (table == null)
            {
                if (dbConnection.ValidTableName(tableName))
                {
                    string filter = fileId != 0 ? string.Format("{0}={1}", DataSchemaBuilder.FILE_ID, fileId) : "";
                    table = dbConnection.ExecuteScan(tableName, filter, null, null, null, null, LockAction.NONE);
                    _metaDataTables.Add(key, table);
                }
            }

            return table;
        }

        /// <summary>
        /// Keys are collected before removal because a Hashtable cannot change while its Keys are
        /// enumerated; _schemaMappings and the reload list are left as they are.
        /// </summary>
        private static void FlushCache(IDataBridge dbConnection)
        {
            ArrayList alKeysToDelete = new ArrayList();
            
            //Get list of keys that pertain to the dataFolder of the dbConnection that raised the event.
            foreach (string key in DataSchemaBuilder._metaDataTables.Keys)
                if (key.StartsWith(string.Format("{0}_", dbConnection.DataFolder)))
                    alKeysToDelete.Add(key);

            //Delete them
            foreach (string key in alKeysToDelete)
                _metaDataTables.Remove(key);
        }

        private static void ProcessOverrides(string tableName, DataRow[] rows)
        {
            if (_fieldOverrides.HasOverrides(tableName))
                foreach (DataRow row in rows)
                    _fieldOverrides.ProcessRow(tableName, row);
        }

        /// <summary>
        /// Matches a FILENAME ending in "GROUP.ABC", built from the first three characters of
        /// tablename and the text between its first two underscores, then sets recordName to what
        /// follows that file's RootName. Example: "ABC_DEF_Record" gives "DEF.ABC" and, with
        /// RootName "ABC_DEF_", recordName "Record". Without two underscores Substring throws; no
        /// matching file throws Exception.
        /// </summary>
        private static int GetFileId(IDataBridge dbConnection, string tablename, string type, ref string recordName)
        {
            string fileKey = string.Format("{0}_{1}_fileTable", dbConnection.DataFolder, type);
            DataTable fileTable = (DataTable)_metaDataTables[fileKey];

            if (fileTable == null)
            {
                string fileTableName = string.Format("{0}_DCT_FILE_DEFS", type.ToUpper());
                fileTable = dbConnection.ExecuteScan(fileTableName, "", null, null, null, null, LockAction.NONE);
                DataSchemaBuilder.ProcessFileTable(dbConnection, fileTable);
                _metaDataTables.Add(fileKey, fileTable);
                DataSchemaBuilder.AddToReloadTableList(fileTableName);
            }

            string sFile = tablename.Substring(0, 3);
            int firstUnderscore = tablename.IndexOf("_");
            int secondUnderscore = tablename.IndexOf("_", firstUnderscore + 1);
            string groupCode = tablename.Substring(firstUnderscore + 1, secondUnderscore - (firstUnderscore + 1));
            sFile = string.Format("{0}.{1}", groupCode, sFile).ToUpper();

            int fileid = -1;
            string filename;

            foreach (DataRow row in fileTable.Rows)
            {
                filename = (string)row["FILENAME"];
                filename = filename.Substring(filename.LastIndexOf("\\") + 1);
                filename = filename.ToUpper();

                if (filename == sFile)
                {
                    fileid = (int)row[DataSchemaBuilder.FILE_ID];
                    recordName = tablename.Substring(row[DataSchemaBuilder.RootName].ToString().Length);
                    break;
                }
            }

            if (fileid == -1)
                throw new Exception("Unable to retrieve metadata from the database.");

            return fileid;
        }

        private static void bridge_ConnectionRefreshed(object sender, EventArgs e)
        {
            _connectionCache.Remove(sender);
            DataSchemaBuilder.FlushCache((IDataBridge)sender);
        }

        /// <summary>
        /// Entries are stored upper-case and the Hashtable compares case-sensitively, hence ToUpper
        /// before the lookup.
        /// </summary>
        private static void bridge_TableChanged(object sender, string tableName)
        {
            if (_reloadTableList.Contains(tableName.ToUpper()))
            {
                _connectionCache.Remove(sender);
                DataSchemaBuilder.FlushCache((IDataBridge)sender);
            }
        }
    }
}
