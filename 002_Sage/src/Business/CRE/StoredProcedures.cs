/*
 * Forwards a create-file request, with its name, dictionary and file code, to the data bridge the
 * caller passes in.
 */
using System;
using Sage.Data.CRE;

namespace Sage.Business.CRE
{
	public class StoredProcedures
	{
		[StoredProcedureOriginalQuery("create procedure spCreateFile(@name String, @dictionary String, @fileCode Int32) as create file \"@name\" with \"@dictionary,@fileCode\"")]
		public static void spCreateFile(string __paramname, string __paramdictionary, int __paramfileCode, IDataBridge dbconnection, out int recordsaffected)
		{
			if (dbconnection == null) throw new StoredProcedureException("Bad Connection");
			// A null bridge is rejected before the count is set, and the count becomes 1 only once
			// CreateFile returns.
			recordsaffected = 0;
			dbconnection.CreateFile(__paramname, __paramdictionary, __paramfileCode);
			recordsaffected = 1;
		}
	}
}
