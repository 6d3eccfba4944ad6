/*
 * Keeps a process-wide registry of live connections, grouped by upper-cased DatabaseQualifier.
 * Every method locks the same table. This lets one connection reset the caches of the other
 * connections to the same database.
 */
using System;
using System.Collections;
using Sage.Data.CRE;

namespace Sage.Data.CRE.Transactional {
    public class ConnectionManager {
		private static Hashtable _connections = new Hashtable();
	
			public static void AddConnection(IDataConnection conn) {
				if(conn != null) {
					// The qualifier is upper-cased, so "db1" and "DB1" share one list.
					string database = conn.DatabaseQualifier.ToUpper();
					ArrayList connArray;					
					lock(_connections) {
						connArray = _connections[database] as ArrayList;
						if(connArray == null) {
							connArray = new ArrayList();
							_connections.Add(database, connArray);
						}
					
						// The same connection is added only once, however often it is registered.
						if(!connArray.Contains(conn)) {
							connArray.Add(conn);
						}
					}
				}
			}
	
			public static void RemoveConnection(IDataConnection conn) {
				if(conn != null) {
					string database = conn.DatabaseQualifier.ToUpper();
					ArrayList connArray;
					lock(_connections) {
						 connArray = _connections[database] as ArrayList;
						 if(connArray != null && connArray.Contains(conn)) {
							 // The list stays in the table even when it becomes empty.
							 connArray.Remove(conn);
						}
					}
				}
			}
	
			public static void ResetRelatedConnections(IDataConnection conn) {
				if(conn != null) {
					string database = conn.DatabaseQualifier.ToUpper();
					ArrayList connArray;
					lock(_connections) {
						connArray = _connections[database] as ArrayList;
						if(connArray != null) {
							foreach(IDataConnection connection in connArray) {
								// The caller is skipped, so only the other connections reset their
								// caches.
								if(connection is ICacheCoherencyControl && connection != conn) {
									((ICacheCoherencyControl)connection).Reset();
								}
							}
						}
					}
				}
			}		
	}
}
