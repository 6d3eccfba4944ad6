using System;

namespace Sage.AOF
{
	/// <summary>
	/// Any activator agent that wants to know the license keys that would otherwise cause it to be 
	/// sourced, but not used for real activation request should implement this interface.  This will cause the 
	/// activator to gget the string[] of licenses that would otherwise be passed into the activate method
	/// </summary>
	public interface IRequireLicensing
	{
		/// <summary>
		/// The activator agent will call back in with a string[] of licenses that were requested to be fetched
		/// and should normally be passed to the Activate method
		/// </summary>
		/// <param name="licenses">The string[] of the licenses, kind of a list of the arguments that should have been passed in</param>
		/// <returns>True to abort the actual activation, false to allow the typical activation sequence to continue</returns>
		bool ApplyLicenses(String[] licenses);
	}
}
