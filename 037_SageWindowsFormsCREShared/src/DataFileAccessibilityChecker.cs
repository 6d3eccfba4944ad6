/*
 * Checks that named data files can be opened through a FileOpenerUtility, either one at a time or
 * as a list gathered beforehand, and shows a message box describing each failure. When reservation
 * is on, each opened handle is kept in a table keyed by file name, so the file stays open until
 * ReleaseFiles closes it. Otherwise every file is closed right after its check. Folder and
 * credentials are given directly or read from an app shell's global data store.
 */
using System;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Collections;

using Sage.Data.CRE;
using Sage.Data.CRE.Transactional;
using Sage.UI.AppShell;

namespace Sage.Windows.Forms.CRE.Shared
{
    [ CLSCompliant( false ), 
      Description("This component ensures access to TS data files.") ]
    public class DataFileAccessibilityChecker
    {
        #region Members

        /// <summary>
        /// Used for every open and close, so all checks share the same folder and credentials.
        /// </summary>
        private readonly FileOpenerUtility _fileOpener;
        private StringCollection _fileNameCollection;
        /// <summary>
        /// Maps each reserved file name to its short handle. It is filled only when reservation is
        /// on.
        /// </summary>
        private Hashtable _fileInformation;
        private bool _bReserveFiles = false;

        #endregion

        #region Constructors
        public DataFileAccessibilityChecker(IAppShell appShell, bool bReserveFilesToEnsureLaterAccess)
        {
            _bReserveFiles = bReserveFilesToEnsureLaterAccess;

            // Store keys are the shell ID followed by the property name. A missing folder entry
            // gives an empty string, so the path becomes just a backslash.
            string strDataFolderPath = InternalGetGlobalDataProp(appShell, "DataFolder") + @"\";
            string strUserID = InternalGetGlobalDataProp(appShell, "UserID");
            string strPassword = InternalGetGlobalDataProp(appShell, "Password");     

            _fileOpener = new FileOpenerUtility(strDataFolderPath, strUserID, strPassword);
            _fileNameCollection = new StringCollection();
            _fileInformation = new Hashtable();
        }
        public DataFileAccessibilityChecker(string strDataFolderPath, string strUserID, string strPassword, bool bReserveFilesToEnsureLaterAccess)
        {
            _bReserveFiles = bReserveFilesToEnsureLaterAccess;

            _fileOpener = new FileOpenerUtility(strDataFolderPath, strUserID, strPassword);
            _fileNameCollection = new StringCollection();
            _fileInformation = new Hashtable();
        }
        #endregion

        #region Public Methods

        public void AddDataFileToFileList(string strFileName)
        {
            _fileNameCollection.Add(strFileName);
        }

        public bool EnsureFileListAccessibility()
        {
            // Stops at the first file that fails, so later files are neither checked nor reported.
            // Files opened before it stay reserved when reservation is on.
            foreach (string strFileName in _fileNameCollection)
            {
                if( !OpenDataFile(strFileName) )
                {
                    return false;
                }
            }
            return true;
        }

        public bool EnsureSingleFileAccessibility(string strFileName)
        {
            if( !OpenDataFile(strFileName) )
            {
                return false;
            }
            return true;
        }

        public void ReleaseFiles()
        {
            // Handles equal to 0 are skipped. The table is cleared afterwards so the same names
            // can be reserved again.
            IDictionaryEnumerator en = _fileInformation.GetEnumerator();
            while (en.MoveNext())
            {
                short fileHandle = (short) en.Value;
                if (fileHandle != 0)
                {
                    _fileOpener.CloseDataFile(fileHandle);
                }
            }
            _fileInformation.Clear();
        }
        #endregion

        #region Support Routines
        private bool OpenDataFile(string strFileName)
        {
            bool bSuccess = false;

            const string strToken = ".";
            char[] chToken = strToken.ToCharArray();
            string[] strNames = null;
            // The name must have the form base.extension; for example, "AR.DAT" splits into "AR"
            // and "DAT". Anything after a second dot is dropped.
            strNames = strFileName.Split(chToken);

            short fileHandle = _fileOpener.OpenDataFile(strNames[0], strNames[1]);
            // Success is judged by the utility's status after the call, not by the returned
            // handle.
            if (_fileOpener.XioStatus() == (short)tsErrorCodes.NO_ERROR)
            {
                bSuccess = true;
                if (_bReserveFiles)
                {
                    // Hashtable.Add throws on a duplicate key, so reserving the same name twice
                    // needs a ReleaseFiles call in between.
                    _fileInformation.Add(strFileName, fileHandle);
                }
                else
                {
                    _fileOpener.CloseDataFile(fileHandle);
                }
            }
            else
            {
                bSuccess = false;

                DisplayErrorMessage(strFileName, _fileOpener.XioStatus());
            }
            return bSuccess;
        }

        private static void DisplayErrorMessage(string strFileName, short ioStatus)
        {
            string strEM = string.Format("Unable to access the {0} data file.", strFileName);

            // Statuses without a case below get only the general first line of the message.
            switch ((tsErrorCodes) ioStatus)
            {
                case tsErrorCodes.FILE_MISSING:
                    strEM += "\rThe file does not exist and it is required.";
                    break;
                
                case tsErrorCodes.FILE_LOCKED:
                    strEM += "\rThe file is locked.";
                    break;
                
                case tsErrorCodes.FILE_BAD:
                    strEM += "\rThe file is corrupt.";
                    break;
                
                case tsErrorCodes.WRONG_FILE_VERSION:
                    strEM += "\rThe file needs to be upgraded.";
                    break;
                
                case tsErrorCodes.NO_FILE_ACCESS:
                    strEM += "\rYou do not have security access to this file.";
                    break;
            }

            System.Windows.Forms.MessageBox.Show( strEM, "Data Accessibility Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error );
        }

        
        private static string InternalGetGlobalDataProp( IAppShell appShell, string prop )
        {
            string propValue = string.Empty;
            if( appShell != null )
            {
                string key = appShell.ID + prop;
                if( appShell.GlobalDataStore.Contains( key ) )
                {
                    // A stored value that is not a string comes back as null through the as cast.
                    propValue = appShell.GlobalDataStore.GetData( key ) as string;
                }
            }
            return propValue;
        }

        #endregion
    }
}
