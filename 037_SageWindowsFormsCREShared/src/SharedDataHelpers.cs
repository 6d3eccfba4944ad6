/*
 * Moves data between a WorkingSet and the entity service through a ServiceProxy stored in the
 * working set under the key "ServiceProxy". PersistDataTable sends a cached DataSet to an update
 * command. RetrieveDataTable returns a cached table, or fetches it with a retrieval command and
 * caches the result. RetrieveDataSet only reads the cache. Errors thrown by the service calls are
 * shown in a message box rather than rethrown, and the wait cursor is restored in every case.
 */
using System;
using System.Data;
using System.Windows.Forms;
using System.Collections;

using Sage.AOF;
using Sage.Business.CRE;

namespace Sage.Windows.Forms.CRE.Shared
{
	public class SharedDataHelpers
	{
        public static void PersistDataTable(WorkingSet ws, string sDataSetName, 
                                            string sDataUpdateCommand, string sDataTableName)
		{
            if(ws != null && ws.Contains("ServiceProxy"))
            {
                ServiceProxy serviceProxy = (ServiceProxy)ws.GetValue("ServiceProxy");
                if (serviceProxy != null && ws.Contains(sDataSetName))
                {
                    DataSet dsData = (DataSet)ws.GetValue(sDataSetName);
                    if (dsData != null)
                    {
                        // force any pending edits
                        if (sDataTableName != null && sDataTableName.Length > 0 &&                           
                            dsData.Tables.Contains(sDataTableName) && dsData.Tables[sDataTableName].Rows.Count == 1)
                        {
                            // EndEdit is applied only when the named table holds exactly one row.
                            // Tables with zero or several rows are sent with their rows left as
                            // they are.
                            dsData.Tables[sDataTableName].Rows[0].EndEdit();
                        }

                        Hashtable ht = new Hashtable();
                        // The update command receives the whole DataSet, keyed by its working-set
                        // name.
                        ht[sDataSetName] = dsData;
                        try
                        {
                            Cursor.Current = Cursors.WaitCursor;
                            serviceProxy.Execute(sDataUpdateCommand, ht);
                        }
                        catch(Exception ex)
                        {
                            MessageBox.Show(ex.Message);
                        }
                        finally
                        {
                            Cursor.Current = Cursors.Default;
                        }
                    }
                }
            }		
		}

        public static DataTable RetrieveDataTable(WorkingSet ws, string sDataSetName, 
                                                  string sDataSetRetrievalCommand, string sDataTableName)
		{
            DataTable dtData = null;

            bool bDataSetNameDefined    = (sDataSetName != null && sDataSetName.Length > 0);
            bool bDataTableNameDefined  = (sDataTableName != null && sDataTableName.Length > 0);
			
            // A table name is required in every case. The DataSet name is optional and decides
            // where the table is looked for and stored.
            if (ws == null || !bDataTableNameDefined)
            {
                return dtData;
            }

            DataSet dsData = null;
            // With a DataSet name, a cached set that lacks the table falls through and is handed
            // to the retrieval command as input. Without one, the table is looked up directly
            // under its own name.
            if (bDataSetNameDefined && ws.Contains(sDataSetName))
            {
                dsData = (DataSet) ws.GetValue(sDataSetName);
                if ( dsData.Tables.Contains(sDataTableName) )
                {
                    return dsData.Tables[sDataTableName];
                }
            }
            else if (!bDataSetNameDefined && ws.Contains(sDataTableName))
            {
                return (DataTable) ws.GetValue(sDataTableName);
            }

            if (sDataSetRetrievalCommand != null && sDataSetRetrievalCommand.Length > 0 &&
                ws.Contains("ServiceProxy"))
            {
                Hashtable ht = new Hashtable();
                if (dsData != null)
                {
                    ht.Add(sDataSetName, dsData);
                }

                ServiceProxy serviceProxy = (ServiceProxy)ws.GetValue("ServiceProxy");
                if (serviceProxy != null)
                {
                    string[] sOutParams = new string[1];
                    // The output key is the DataSet name when given, else the table name. For
                    // example, set "Orders" with table "Lines" asks for "Orders" and returns its
                    // "Lines" table.
                    sOutParams[0] = bDataSetNameDefined ? sDataSetName : sDataTableName;
                    try
                    {
                        Cursor.Current = Cursors.WaitCursor;
                        Hashtable htRetValue = serviceProxy.ExecuteAndReturn( sDataSetRetrievalCommand, ht, sOutParams );

                        if (htRetValue == null || !htRetValue.ContainsKey(sOutParams[0]))
                        {
                            // A null result also covers a failure the proxy's handler absorbed,
                            // since ExecuteAndReturn then returns null.
                            return null;
                        }

                        if (bDataSetNameDefined)
                        {
                            dsData = (DataSet) htRetValue[sOutParams[0]];
                            // The returned DataSet replaces any cached one before the table is
                            // taken from it.
                            ws.SetValue(sOutParams[0], dsData);
                            if ( dsData != null )
                            {
                                dtData = dsData.Tables[sDataTableName];
                            }
                        }
                        else
                        {
                            dtData = (DataTable) htRetValue[sOutParams[0]];
                            // Without a DataSet name, the fetched table is cached under its own
                            // name, so the next call finds it directly.
                            ws.SetValue(sOutParams[0], dtData);
                        }
                    }
                    catch(Exception ex)
                    {
                        MessageBox.Show(ex.Message);
                    }
                    finally
                    {
                        Cursor.Current = Cursors.Default;
                    }
                }
            }
            return dtData;
        }

        /// <summary>
        /// Never calls the service. A null working set, an empty name or a name not in the working
        /// set gives null.
        /// </summary>
        public static DataSet RetrieveDataSet(WorkingSet ws, string sDataSetName )
        {
            bool bDataSetNameDefined = (sDataSetName != null && sDataSetName.Length > 0);

            if (ws == null)
            {
                return null;
            }
            if (bDataSetNameDefined && ws.Contains(sDataSetName))
            {
                return (DataSet) ws.GetValue(sDataSetName);
            }
            return null;
        }
    }
}
