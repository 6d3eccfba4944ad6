using Sage.AOF;
using Sage.Data.CRE;
using Sage.Data.CRE.Transactional;
using Sage.Diagnostics;
using System;

namespace Sage.Presentation.CRE
{
	/// <summary>
	/// Validation Agent for checking a resolver's table.  Requires resolver in working set.
    /// <list type="bullet">
    ///   <listheader>
    ///     <term>Working Set</term>
    ///     <description>Description</description>
    ///   </listheader>
    ///   <item>
    ///     <term>Resolver</term>
    ///     <description>The resolver of the table.</description>
    ///   </item>
    /// </list>
	/// </summary>
	public class TableAccessibleValidationAgent : Agent
	{
		/// <summary>
		/// Initializes a new instance of the TableAccessibleValidationAgent class.
		/// </summary>
		public TableAccessibleValidationAgent()
		{
		}

		#region Method Overrides
		protected override void OnActivate()
		{
			// Reads the entry ResolverAgent stores under ResolverKey just before activating its
			// validation agents.
			TableSetResolver resolver = workingSet.GetValue(ResolverAgent.ResolverKey) as TableSetResolver;

			// ensure we have a resolver in our working set.
			ArgumentValidator.ValidateNonNullReference(resolver, ResolverAgent.ResolverKey, "TableAccessibleValidationAgent");

			try
			{
                // Connects with the current accounting connection details rather than anything
                // held by the resolver.
                Sage.Data.AOF.IConnectionInfo currentAccountingConnectionInfo = CurrentConnectionInfo.GetAccountingInfo();

				tsDbConnectionString connectionString = new tsDbConnectionString(currentAccountingConnectionInfo.ConnectionString);

				using (IDataConnection connection = ConnectionFactory.CreateConnection(connectionString.Provider))
				{
					connection.DatabaseQualifier = connectionString.Database;
					connection.UserID = connectionString.UserID;
					connection.Password = connectionString.Password;

					connection.Open();

					// An empty table name list opens the connection but checks nothing, so
					// validation passes.
					foreach (string tableName in resolver.ResolvedTableNames)
					{
						using (IDataCursor cursor = connection.CreateCursor(tableName, CursorMode.ReadOnly, false))
						{
							// Fetching only the first row proves each table can be opened and read
							// without scanning it.
							cursor.FetchFirst();
						}
					}
				}
			}
			catch (Exception ex)
			{
				// Any failure, including a bad connection string or open, is wrapped so the caller
				// sees which resolver failed, with the original kept as the inner exception.
				throw new ResolveValidationException(ex.Message, ex, resolver);
			}
		}
		#endregion
	}
}
