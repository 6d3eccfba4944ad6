using System.Globalization;

namespace Sage.Data.AOF
{
	#region ConnectionInfo

	/// <summary>
	/// Represents a set of connection propeties for a given database.
	/// </summary>
	public abstract class ConnectionInfo : IConnectionInfo
	{
		#region Constructors
		/// <summary>
		/// Creates a ConnectionInfo without a database type.
		/// </summary>
		protected ConnectionInfo()
		{
		}

		/// <summary>
		/// Creates a ConnectionInfo. The database type must be specified.
		/// </summary>
		/// <param name="dbType">The database type.</param>
		protected ConnectionInfo(string dbType)
		{
			_dbType = dbType;
		}
		#endregion
		#region IConnectionInfo Members

		/// <summary>
		/// Clone the implemented instance of ConnectionInfo
		/// </summary>
		/// <returns>The implemented clone</returns>
		public IConnectionInfo Clone()
		{
			// Clone is a template method. The subclass supplies the empty instance and the chained
			// SetInstanceData calls copy the state.
			IConnectionInfo returnValue = this.CreateType();
			this.SetInstanceData((ConnectionInfo)returnValue);
			return returnValue;
		}
		#endregion

		#region Properties

		/// <summary>
		/// Gets the database type.
		/// </summary>
		/// <value>The database type.</value>
		public string DBType
		{
			get { return _dbType; }
		}


		#endregion

		#region Methods


		/// <summary>
		/// Gets the connection string.  This method is abstract such that subclasses have the privilege of determining how
		/// the connection string is formed based on the core properties.
		/// </summary>
		/// <returns>The connection string.</returns>
		protected abstract string GetConnectionString();
		#endregion

		#region IConnectionInfo Members

		/// <summary>
		/// Gets the connection string.
		/// </summary>
		/// <value>The connection string.</value>
		public string ConnectionString
		{
			get {return GetConnectionString();}
		}


		/// <summary>
		/// Set an additional flag
		/// </summary>
		/// <param name="flagName">Name of the flag.</param>
		/// <param name="flagValue">The flag value.</param>
		public void SetFlag(string flagName, object flagValue)
		{
			// Null names or values are ignored with no error.
			if (flagName != null && flagValue != null)
			{
				// A subclass claims a flag by returning true from ApplyFlag. Any unclaimed flag is
				// appended as "name=value;", e.g. "Timeout=30;".
				if (!ApplyFlag(flagName, flagValue))
				{
					// Flags only accumulate, so setting the same name twice appends it twice.
					// Clone copies only _dbType here, so appended flags are not carried over
					// unless a subclass copies them.
					this._additionalflags = _additionalflags + string.Format(
						CultureInfo.CurrentCulture, 
						"{0}={1};", flagName, flagValue.ToString() );
				}
			}
		}
		#endregion

		#region protected members

		/// <summary>
		/// Gets the additional flags.
		/// </summary>
		/// <value>The additional flags.</value>
		protected string AdditionalFlags
		{
			get { return _additionalflags; }
		}

		/// <summary>
		/// This method is abstract such that subclasses may construct their respective types.
		/// </summary>
		protected abstract IConnectionInfo CreateType();

		/// <summary>
		/// This method is virtual such that subclasses may overload it to set their instance data.
		/// </summary>
		/// <param name="connectionInfo">The connection info.</param>
		protected virtual void SetInstanceData(ConnectionInfo connectionInfo)
		{
			connectionInfo._dbType = this._dbType;
		}

		/// <summary>
		/// This method is virtual such that subclasses may overload it to apply particular flags.
		/// </summary>
		/// <param name="flagName">Name of the flag.</param>
		/// <param name="flagValue">The flag value.</param>
		/// <returns>Whether the flag was applied.</returns>
		protected virtual bool ApplyFlag(string flagName, object flagValue)
		{
			// The base class claims no flags, so every flag falls through to AdditionalFlags.
			return false;
		}

		#endregion

		#region Members
		private string _dbType;
		private string _additionalflags = string.Empty;
		#endregion
	}
	#endregion
}
