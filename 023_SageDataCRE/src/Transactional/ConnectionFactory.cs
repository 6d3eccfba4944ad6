/*
 * Maps provider names to connection classes and creates connections through reflection. The static
 * constructor fills one shared case-insensitive table. CreateConnection looks up the type and
 * calls its parameterless constructor. Providers lists the registered names.
 */
using System;
using Sage.Data.CRE;
using System.Collections;
using System.Reflection;

namespace Sage.Data.CRE.Transactional
{
    public sealed class ConnectionFactory
    {
        private static Hashtable	s_providers;

        static ConnectionFactory()
        {
            // Both the hash code provider and the comparer must ignore case, or keys that differ
            // only in case would be treated as different providers.
            s_providers	= new Hashtable(System.Collections.CaseInsensitiveHashCodeProvider.Default, System.Collections.CaseInsensitiveComparer.Default);
            s_providers["Accounting Data"] = typeof(AccountingDataConnection);
            s_providers["Estimating Estimate"] = typeof(EstimatingDataConnection);
            s_providers["Estimating Database"] = typeof(EstimatingDatabaseConnection);
            s_providers["System"] = typeof(SystemConnection);
        }

        public static string[] Providers
		{
			get
			{
				string[] names = new string[s_providers.Count];
				s_providers.Keys.CopyTo(names, 0);
				// The sort works on a new copy of the keys, so callers can change the returned
				// array without touching the table.
				Array.Sort(names);
				return names;
			}
		}
		
		public static IDataConnection CreateConnection(String provider)
		{
			IDataConnection conn = null;
			// An unknown name gives null from the Hashtable, not an exception.
			Type t = (Type)s_providers[provider];
			if (t == null)
			{
				String msg = String.Format("Invalid provider argument for ConnectionFactory: {0}",
											provider);
				throw new ArgumentException(msg, "provider");
			}
			else
			{
                try
				{
                    conn = (IDataConnection)Activator.CreateInstance(t);
                }
                catch (TargetInvocationException ex)
                {
                    throw new tsDbConnectionException("Error creating transactional connection: " + ex.InnerException.Message, ex.InnerException);
                }
			}
			return conn;
		}
    }
}
