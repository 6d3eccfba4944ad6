/*
 * Creates data access providers from a configured assembly name, type name and optional codebase,
 * making a new instance on every GetProvider call. CreateProvider loads the component through
 * TypeFactory, using the three-argument call only when a codebase is set, and writes any failure
 * to the event log instead of rethrowing it. Each GetProvider overload then binds the new provider
 * either to a connection string or to an existing transaction id, through the Initialize methods
 * of DataAccessProvider.
 */
using System;
using System.Data;
using System.Globalization;
using Sage.Activation;
using Sage.Diagnostics;


namespace Sage.Data.AOF
{
	/// <summary>
	/// This is the DataAccessProviderFactory class. This class creates an specific 
    /// DataAccessProvider based on an assembly and type and optionally the codebase.
    /// </summary>
	internal class DataAccessProviderFactory
	{
		
		public DataAccessProviderFactory(string assembly, string type, string codebase)
		{
			ArgumentValidator.ValidateNonEmptyString(assembly, 
                                    "assembly", this.GetType().Name);
            ArgumentValidator.ValidateNonEmptyString(type, 
                                    "type", this.GetType().Name);

			_assembly = assembly;
			_type = type;
			// Null is stored as empty, so the Length checks in CreateProvider need no null test.
			_codebase = (codebase != null)?codebase:String.Empty;
		}

		public IDataAccessProvider GetProvider(string connectionString)
		{
            IDataAccessProvider provider = CreateProvider();
            ((DataAccessProvider)provider).Initialize(connectionString);
            return(provider);
		}

        public IDataAccessProvider GetProvider(int transactionId)
        {
            // Once bound to a transaction id, the provider's GetConnection returns that pooled
            // transaction's connection instead of opening a new one.
            IDataAccessProvider provider = CreateProvider();
            ((DataAccessProvider)provider).Initialize(transactionId);
            return(provider);
        }


        private IDataAccessProvider CreateProvider()
        {
            IDataAccessProvider provider = null;
			try
			{
				if (_codebase.Length > 0)
				{
                    provider = (IDataAccessProvider)TypeFactory.CreateDotNetComponent(_assembly, _type, _codebase);
				}
				else
				{
					provider = (IDataAccessProvider)TypeFactory.CreateDotNetComponent(_assembly, _type);
				}
			}
			catch(Exception ex)
			{
                // Any exception is caught, and its message is logged with the assembly, type and
                // codebase; provider then stays null, and null is what gets returned.
                string message = null;
				if (_codebase.Length > 0)
				{
                    message = string.Format(CultureInfo.CurrentCulture,
                        StringTable.GetString("ErrorCreatingDataAccessComponentsProviderWithCodebase"), 
                        _assembly, _type, _codebase, ex.Message);
				}
				else
				{
				    message = string.Format(CultureInfo.CurrentCulture,
                        StringTable.GetString("ErrorCreatingDataAccessComponentsProvider"), 
                        _assembly, _type, ex.Message);
				}
				EventLogger.WriteMessage(this.GetType().Name,
                    message, Diagnostics.MessageType.Error);
			}

			return provider;
        }

        private string _assembly;
        private string _type;
        private string _codebase;
		
	}
}
