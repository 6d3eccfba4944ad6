using System;

namespace Sage.AOF
{
	/// <summary>
	/// Describes the various scopes that are available using the WorkingSet IAPI
	/// </summary>
	public enum WorkingSetScope
    {
		/// <summary>
		/// Types that are scoped within a working set will be associated with a given .NET app domain. If
		/// the service is used remotely, the WorkingSet will be serialized up to the service and utilized.
		/// </summary>
		Local,

		/// <summary>
		/// Types that are scoped within a working set across a given .NET app domain.
		/// </summary>
		AppDomain,


		/// <summary>
		/// NOT SUPPORTED!  Reserved
		/// </summary>
		Machine,

		/// <summary>
		/// Names of other versions for the app-domain scope, the one a desktop session's agents share;
		/// INSTANCE and WorkingSet name the working set's own (Local) scope.
		/// </summary>
		Global = AppDomain,
		Session = AppDomain,
		GLOBAL = AppDomain, Public = AppDomain, Browse = AppDomain, BufferedObjectManager = AppDomain, STACKED = AppDomain, INSTANCE = Local, WorkingSet = Local,
	}
}
