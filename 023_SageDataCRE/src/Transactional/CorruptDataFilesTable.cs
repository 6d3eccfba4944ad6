using System;
using System.Data;
using System.IO;
using System.Collections;
using System.Text;

namespace Sage.Data.CRE.Transactional
{
    /// <summary>
    /// Table of corrupt files.
    /// </summary>
    internal class CorruptDataFilesTable
    {
        /// <summary>
        /// Unique ID of the file.
        /// </summary>
        public const string CORRUPT_FILE_ID = "CORRUPT_FILE_ID";
        /// <summary>
        /// The full name of the file, with the path.
        /// </summary>
        public const string FULLNAME = "FULLNAME";
        /// <summary>
        /// The directory where the file is located.
        /// </summary>
        public const string DIRECTORY = "DIRECTORY";
        /// <summary>
        /// The name of the file without the path.
        /// </summary>
        public const string FILENAME = "FILENAME";
        /// <summary>
        /// The extension of the file.
        /// </summary>
        public const string EXTENSION = "EXTENSION";
        /// <summary>
        /// The corruption status of the file, which is one of the 
        /// CorruptionStatus enums.
        /// </summary>
        public const string STATUS = "STATUS";
        /// <summary>
        /// A string description of the corruption status. Not a column in the table,
        /// this is generated so it can appear as a column in queries.
        /// </summary>
        public const string STATUS_STRING = "STATUS_STRING";
        /// <summary>
        /// Column order matters: the constructor turns index 0 into the auto-increment primary key.
        /// </summary>
        private DataColumn[] _columns = new DataColumn[] {new DataColumn(CORRUPT_FILE_ID, typeof(int)),
                                                             new DataColumn(FULLNAME, typeof(string)), 
                                                             new DataColumn(DIRECTORY, typeof(string)), 
                                                             new DataColumn(FILENAME, typeof(string)), 
                                                             new DataColumn(EXTENSION, typeof(string)),
                                                             new DataColumn(STATUS, typeof(int)),
                                                             new DataColumn(STATUS_STRING, typeof(string))};
        private DataTable _table;
        private ArrayList _folderSpecs;
        /// <summary>
        /// Constructs a new CorruptDataFilesTable with the specified name.
        /// </summary>
        public CorruptDataFilesTable(string name)
        {
            _folderSpecs = new ArrayList();
            _table = new DataTable(name);
            // AutoIncrement numbers rows, so AddRow never sets CORRUPT_FILE_ID.
            _columns[0].AutoIncrement = true;
            _table.Columns.AddRange(_columns);
            DataColumn[] primarykeys = new DataColumn[] {_columns[0]};
            _table.PrimaryKey = primarykeys;
        }

        /// <summary>
        /// Returns the table of corrupt files.
        /// </summary>
        public DataTable Table
        {
            get
            {
                return _table;
            }
        }
        /// <summary>
        /// Adds a new row to the table for the file at fullFilePath, with the
        /// given CorruptionStatus.
        /// </summary>
        public void AddRow(string fullFilePath, CorruptionStatus status)
        {
            // check for a duplicate entry
            try
            {
                // Quotes are doubled and the LIKE wildcards * and % are bracketed, so the path is
                // matched as literal text.
                string searchclause = "FULLNAME LIKE '" + EscapeLikeValue(fullFilePath) + "'";
                DataRow[] rows = _table.Select(searchclause);
                // A path that is already listed is ignored. If the select throws, the check is
                // skipped and the row is still added.
                if (rows.Length > 0) return;
            }
            catch (Exception)
            {}
            FileInfo fi = new FileInfo(fullFilePath); 
            DataRow row = this._table.NewRow();
            row[FULLNAME] = fi.FullName;
            row[DIRECTORY] = fi.DirectoryName;
            row[FILENAME] = PervasiveDataFileInfo.FileNameFromGateway(fullFilePath);
            row[EXTENSION] = PervasiveDataFileInfo.ExtensionFromGateway(fullFilePath);
            row[STATUS] = (int)status;
            row[STATUS_STRING] = StatusString(status);

            this._table.Rows.Add(row);
        }

        private static string EscapeLikeValue(string value)
        {
            if (value == null) return value;
            StringBuilder sb = new StringBuilder(value.Length);
            foreach (char c in value)
            {
                if (c == '\'') sb.Append("''");
                else if (c == '[' || c == ']' || c == '*' || c == '%') sb.Append('[').Append(c).Append(']');
                else sb.Append(c);
            }
            return sb.ToString();
        }

        /// <summary>
        /// Returns a user-friendly string of the corruption status.
        /// </summary>
        public static string StatusString(CorruptionStatus status)
        {
            switch (status)
            {
                case CorruptionStatus.NoPVData:
                    return "Data folder under PVData is missing";
                case CorruptionStatus.NoDataDictionary:
                    return "Data dictionary is missing";
                case CorruptionStatus.NoGateway:
                    return "Gateway file is missing";
                default:
                    // Statuses without a description are rejected, so AddRow throws for them
                    // before any row is added.
                    throw new ApplicationException("Unhandled corrupt data file status");
            }
        }

        /// <summary>
        /// Adds a folder to search for data folders whose gateway file is missing.
        /// </summary>
        public void AddFolderSpec(string dir, string fileSpec)
        {
            string searchdir = System.IO.Path.Combine(dir, PervasiveDataFileInfo.DataSubfolder());
            // Data folders are named with "_" where the gateway has ".", so "*.DAT" becomes
            // "*_DAT" under PVData.
            string searchfile = fileSpec.Replace('.', '_');
            FolderSpec newFolder = new FolderSpec(searchdir, searchfile);
            _folderSpecs.Add(newFolder);
        }

        /// <summary>
        /// Scans for CorruptionStatus.NoGateway.
        /// </summary>
        public void ScanForCorruptFiles()
        {
            CheckForMissingGatewayFiles();
        }
        #region checks
        private void CheckForMissingGatewayFiles()
        {
            foreach (FolderSpec fSpec in this._folderSpecs)
            {
                try
                {
                    // Any failure, such as a missing PVData folder or a malformed folder name,
                    // skips the remaining folders of this spec only.
                    string[] dirs = Directory.GetDirectories(fSpec.Path, fSpec.Spec);
                    foreach (string dir in dirs)
                    {
                        string gateway = PervasiveDataFileInfo.GatewayFromDataFolder(dir);
                        if (!File.Exists(gateway))
                        {
                            // a missing gateway!
                            this.AddRow(gateway, CorruptionStatus.NoGateway);
                        }
                    }
                }
                catch (Exception)
                {
                    // continue
                }
            }
        }
        #endregion

        private struct FolderSpec
        {
            public string Path;
            public string Spec;

            public FolderSpec(string path, string spec)
            {
                Path = path;
                Spec = spec;
            }
        }
    }
}
