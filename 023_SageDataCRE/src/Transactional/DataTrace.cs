/*
 * Writes formatted trace messages that carry a fixed tag.
 */
using System;

namespace Sage.Data.CRE.Transactional
{
	internal class DataTrace
	{
		public static void WriteLine(String format, params object[] args)
		{
			string msg = string.Format(format, args);
			System.Diagnostics.Trace.WriteLine("--tsData-- " + msg);
		}		
    }
}
