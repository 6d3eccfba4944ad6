/*
 * Builds an in-memory catalogue of one table-set dictionary. Refresh reads the dictionary's
 * definition from the system database, and its location setting and file names from the accounting
 * database. It then creates one TableSetClassName per name slot, each holding the TableSetName
 * entries whose file code matches. Each class gets a single-bit code, so callers pass a bitmask to
 * the Select, CodeNames and ClassNames methods to pick classes, with 0 meaning all. Data is loaded
 * by the constructor and replaced only by another Refresh call.
 */
namespace Sage.Business.CRE
{
    using System;
    using System.Collections;
    using System.Data;

    using Sage.Data.AOF;
    using Sage.Data.CRE;
    using Sage.Data.CRE.Transactional;
    
	/// <summary>
	/// One name slot of a dictionary. Its fields are set only by TableSetClassNames.Refresh through
	/// the internal constructor, and its names array holds the files found for its code.
	/// </summary>
	public class TableSetClassName : IEnumerable
	{
		#region internal

		internal string dictionary;
		internal int    code;
		internal string codeName;
		internal bool   askName;
		internal TableSetName[] names;

		#endregion

		internal TableSetClassName()
		{}

		public string Dictionary
        {
            get {return dictionary;}
        }

        public int Code
        {
            get {return code;}
        }

        public string CodeName
        {
            get {return codeName;}
        }

        public bool AskName
        {
            get {return askName;}
        }

        public string Name
        {
            // Example: dictionary "ab" and codeName "main" give "AB MAIN"; a null codeName leaves
            // "AB " with a trailing space.
            get {return string.Format("{0} {1}", dictionary, codeName).ToUpper();}
        }

        public override string ToString()
		{
			return Name;
		}

        public TableSetName this[int index]
        {
            get {return names[index];}
        }

        public int Length
        {
            get {return names.Length;}
        }

        #region IEnumerable Members

        public IEnumerator GetEnumerator()
        {
            return names.GetEnumerator();
        }

        #endregion
    }

	/// <summary>
	/// Loaded catalogue for one dictionary. The names array stays in slot order, so index n holds
	/// the class whose code is 1 &lt;&lt; n.
	/// </summary>
	public class TableSetClassNames : IEnumerable
    {
		public const string TableSetText = "data file";

        /// <summary>
        /// Each {0} placeholder receives the dictionary after QuoteLiteral has doubled its quotes.
        /// </summary>
        private const string FileTypeQuery = "SELECT FILE_TYPE, DESCRIPTION, NO_DICTIONARY, PRENAMED_ONLY, NAMED_ONLY, NUM_NAMES, NAME_0, NAME_1, NAME_2, NAME_3, NAME_4 FROM NAM_TS_FILE_TYPES WHERE FILE_TYPE='{0}'";
        private const string LocationQuery = "SELECT FILEABR, ASKNAME FROM CTL_TS_FILE_LOCATIONS WHERE FILEABR='{0}'";
        private const string NameQuery     = "SELECT SCAN.FILENAME, DCT.FILE_CODE FROM ZZ_FILE_SCAN_DATA AS SCAN, ZZ_DATA_DCT_FILE_DEFS AS DCT WHERE SCAN.FILE_ID=DCT.FILE_ID AND SCAN.EXTENSION='{0}'";

        private string               dictionary;
        private string               description;
        private TableSetClassName[]  names;
        private bool                 isPrenamed;
        private bool                 askName;

        public TableSetClassNames(string dictionary)
        {
            this.dictionary = dictionary;
            Refresh();
        }

        /// <summary>
        /// Doubles single quotes so the value can sit inside a SQL string literal, e.g. O'K becomes
        /// O''K; null becomes an empty string.
        /// </summary>
        private static string QuoteLiteral(string value)
        {
            return value == null ? string.Empty : value.Replace("'", "''");
        }

        /// <summary>
        /// Reloads everything from the databases. Exactly one matching file-type row is required;
        /// otherwise names is emptied while description, isPrenamed and askName keep their previous
        /// values. A dictionary flagged NO_DICTIONARY throws ArgumentException before any field
        /// changes.
        /// </summary>
        public void Refresh()
        {
            DataAccessor accountingDb = new DataAccessor(CurrentConnectionInfo.GetAccountingInfo(), DataAccessor.RawCommandsGroup);
            DataAccessor systemDb     = new DataAccessor(CurrentConnectionInfo.GetSystemInfo(), DataAccessor.RawCommandsGroup);

            // need access to table sets dictionary
            DataTable dictionaryTable = systemDb.GetDataTable(string.Format(FileTypeQuery, QuoteLiteral(dictionary)));
            if (dictionaryTable.Rows.Count == 1)
            {
                DataRow dictionaryRow = dictionaryTable.Rows[0];

                bool noDictionary = (bool)dictionaryRow["NO_DICTIONARY"];
                if (noDictionary)
                    throw new ArgumentException(string.Format("{0} is not a table set dictionary.",dictionary), dictionary);

                // NUM_NAMES decides how many classes are created; their code names come from the
                // NAME_n columns the query selects.
                int numNames = (int)dictionaryRow["NUM_NAMES"];
                description  = (string)dictionaryRow["DESCRIPTION"];
                isPrenamed   = (bool)dictionaryRow["PRENAMED_ONLY"];
                askName      = (bool)dictionaryRow["NAMED_ONLY"];

                // The location setting decides naming only when names are neither fixed in
                // advance nor already required by NAMED_ONLY.
                if (!isPrenamed && !askName)
                {
                    // If the location query does not return exactly one row, askName stays false.
                    DataTable locationTable = accountingDb.GetDataTable(string.Format(LocationQuery, QuoteLiteral(dictionary)));
                    if (locationTable.Rows.Count == 1)
                    {
                        askName = (bool)locationTable.Rows[0]["ASKNAME"];
                    }
                }

                // One query fetches every file with this extension; the loop below splits the rows
                // by file code.
                DataTable nameTable  = accountingDb.GetDataTable(string.Format(NameQuery, QuoteLiteral(dictionary)));
                this.names = new TableSetClassName[numNames];
                for (int nameNum=0; nameNum<numNames; nameNum++)
                {
                    TableSetClassName name = new TableSetClassName();
                    name.dictionary = dictionary;
                    // The as cast yields null when the column holds no string, such as a database
                    // null.
                    name.codeName   = dictionaryRow["NAME_" + nameNum.ToString()] as string;
                    // Each slot gets one bit: slot 0 gives 1 and slot 2 gives 4, so codes can be
                    // combined as a mask.
                    name.code       = 1 << nameNum;
                    name.askName    = askName;
                    // code 1 is a special case, as 1 and 0 are both valid for code 1.
                    DataRow[] selectedRows;
                    if (name.code == 1)
                        selectedRows = nameTable.Select("DCT.FILE_CODE=0 OR DCT.FILE_CODE=1");
                    else
                        selectedRows = nameTable.Select(string.Format("DCT.FILE_CODE={0}", name.code));
                    // Each file keeps a reference to its class, which supplies the dictionary for
                    // FullName and the prefixes.
                    name.names = new TableSetName[selectedRows.Length];
                    for (int j=0; j<selectedRows.Length; j++)
                    {
                        name.names[j] = new TableSetName((string) selectedRows[j]["SCAN.FILENAME"], name);
                    }
                    this.names[nameNum] = name;
                }
            }
            else
            {
                names = new TableSetClassName[0];
            }
        }

        public string Dictionary
        {
            get {return dictionary;}
        }
		
		public string Description
		{
			get {return description;}
		}

		public bool IsPrenamed
		{
			get {return isPrenamed;}
		}

		public bool AskName
		{
			get {return askName;}
		}

        public int Length
        {
            get {return names.Length;}
        }

        /// <summary>
        /// Case-insensitive lookup of the first class with this code name. An unknown name returns
        /// 0, which SelectClassNames would treat as all classes.
        /// </summary>
        public int Code(string codeName)
        {
            for (int i=0; i<names.Length; i++)
            {
                if (0==string.Compare(codeName, names[i].codeName, true)) return names[i].code;
            }
            return 0;
        }

        /// <summary>
        /// Searches classes in slot order and returns the first file whose name matches
        /// case-insensitively, or null. The break leaves the inner loop and the name==null test
        /// ends the outer one.
        /// </summary>
        public TableSetName FindName(string fileName)
        {
            TableSetName name = null;
            for (int j=0; j<names.Length && name==null; j++) 
            {
                for (int k=0; k<names[j].names.Length; k++)
                {
                    if (0==string.Compare(names[j].names[k].Name, fileName, true))
                    {
                        name = names[j].names[k];
                        break;
                    }
                }
            }
            return name;
        }

        /// <summary>
        /// Example: with classes coded 1, 2 and 4, a mask of 5 returns the code names of slots 0
        /// and 2.
        /// </summary>
        public string[] CodeNames(int code)
        {
            TableSetClassName[] names = SelectClassNames(code);
            string[] nameList = new string[names.Length];
            for (int i=0; i<names.Length; i++)
            {
                nameList[i] = names[i].CodeName;
            }
            return nameList;
        }

        /// <summary>
        /// Same selection as CodeNames, but returns the upper-cased "DICTIONARY CODENAME" strings.
        /// </summary>
        public string[] ClassNames(int code)
        {
            TableSetClassName[] names = SelectClassNames(code);
            string[] nameList = new string[names.Length];
            for (int i=0; i<names.Length; i++)
            {
                nameList[i] = names[i].Name;
            }
            return nameList;
        }

        // master name list for validation
        public TableSetName[] SelectNames(int code)
        {
            TableSetClassName[] names = SelectClassNames(code);
            ArrayList nameList = new ArrayList();
            foreach (TableSetClassName className in names)
            {
                foreach (TableSetName name in className)
                {
                    nameList.Add(name);
                }
            }                
            return (TableSetName[])nameList.ToArray(typeof(TableSetName));
        }

        public TableSetClassName[] SelectClassNames(int code)
        {
            // Clone returns a new array, so callers can change it without touching the catalogue,
            // though the class objects themselves are shared.
            if (code == 0)
            {
                return (TableSetClassName[])this.names.Clone();
            }

            ArrayList names = new ArrayList(this.names.Length);
            for (int i=0; i<this.names.Length; i++)
            {
                // A class matches when its bit is set in the mask; bits with no class are ignored.
                if ((this.names[i].Code & code) != 0)
                {
                    names.Add(this.names[i]);
                }
            }
            return (TableSetClassName[])names.ToArray(typeof(TableSetClassName));            
        }

        public TableSetClassName this[int index]
        {
            get {return names[index];}
        }

        /// <summary>
        /// Returns 0 for an unknown code name, as Code does.
        /// </summary>
        public int this[string codeName]
        {
            get {return Code(codeName);}
        }

        #region IEnumerable Members

        public IEnumerator GetEnumerator()
        {
            return names.GetEnumerator();
        }

        #endregion
    }

    /// <summary>
    /// A single data file belonging to one class.
    /// </summary>
    public class TableSetName
    {
        private string name;
        private TableSetClassName className;

        internal TableSetName(string name, TableSetClassName className)
        {
            this.name      = name;
            this.className = className;
        }

		public string Name
        {
            get {return name;}
        }

		public TableSetClassName ClassName
        {
            get {return className;}
        }

		public string FullName
		{
            // Example: file "F1" in dictionary "AB" gives "F1.AB".
            get {return string.Format("{0}.{1}", name, className.Dictionary);}
		}

        internal string RawPrefix
        {
            // The dictionary comes first here, giving "AB_F1_". Prefix and TableName pass this
            // string, plus any table name, through TableNameServices.ConvertName.
            get {return string.Format("{0}_{1}_", className.Dictionary, name);}
        }

        public string Prefix
        {
            get {return TableNameServices.ConvertName(RawPrefix);}
        }

        public string TableName(string tableName)
        {
            return TableNameServices.ConvertName(RawPrefix + tableName);
        }
    }
}
