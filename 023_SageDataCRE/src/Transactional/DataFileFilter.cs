/*
 * Decides which scanned data files the scanner keeps. A data file "Ledger.GLT" in folder C:\Co is
 * used only if "C:\Co\PVData\Ledger_GLT\GLT.dct" exists. The constructor caches the root's PVData
 * subfolders and their .dct files, and each check tries that cache before the disk. Rejected files
 * are reported through ExcludedFound with NoPVData or NoDataDictionary.
 */
using System;
using System.Collections.Specialized;
using System.IO;

namespace Sage.Data.CRE.Transactional
{
    internal class DataFileFilter : IFileScannerFilter
    {
        public delegate void ExcludedFileFoundHandler(string fileName, CorruptionStatus status);

        private ExcludedFileFoundHandler _excludedFound;
        private StringCollection _directories = new StringCollection();
        private StringCollection _dictionaries = new StringCollection();

        public DataFileFilter(string dbq)
        {
            // Requires root\PVData to exist, since Directory.GetDirectories throws otherwise. Data
            // files in other location folders are always checked on disk.
            string[] dirs = Directory.GetDirectories(Path.Combine(dbq, "PVData"), "*.*");
            if (dirs != null && dirs.Length > 0)
            {
                _directories.AddRange(dirs);
            }

            foreach (string dir in _directories)
            {
                string[] dcts = Directory.GetFiles(dir, "*.dct");
                if (dcts != null && dcts.Length > 0)
                {
                    _dictionaries.AddRange(dcts);
                }
            }
        }

        public ExcludedFileFoundHandler ExcludedFound
        {
            set
            {
                // Delegates are combined, so each assignment adds a handler.
                _excludedFound += value;
            }
        }

        #region IFileScannerFilter implementation
        public bool UseThisFile(string fileName)
        {
            bool ret = true;

            try
            {
                string path = Path.GetDirectoryName(fileName);
                string name = Path.GetFileName(fileName).Replace('.', '_');
                string root = Path.Combine(path, "PVData");
                string pvData = Path.Combine(root, name);

                // StringCollection.Contains matches exact strings, so a case difference falls
                // through to the disk check. A file is rejected only when both checks fail.
                if (!_directories.Contains(pvData) && !Directory.Exists(pvData))
                {
                    throw new CorruptDataFileException(CorruptionStatus.NoPVData);
                }

                // TrimStart drops the dot; a file with no extension gives an empty name, so its
                // dictionary is not found and the file is rejected.
                string extension = Path.GetExtension(fileName).TrimStart('.');
                string dictionary = Path.Combine(pvData, string.Format("{0}.dct", extension));

                if (!_dictionaries.Contains(dictionary) && !File.Exists(dictionary))
                {
                    throw new CorruptDataFileException(CorruptionStatus.NoDataDictionary);
                }
            }
            catch (CorruptDataFileException c)
            {
                // Only CorruptDataFileException is caught; other exceptions from the path calls
                // propagate.
                ret = false;

                if (_excludedFound != null)
                {
                    _excludedFound(fileName, c.Status);
                }
            }

            return ret;
        }
        #endregion
    }
}
