using System;
using System.Collections;
using System.Runtime.Remoting.Lifetime;
using System.Security.Permissions;

namespace Sage.AOF
{
	/// <summary>
	/// The IService interface is the main abstraction for the AOF services layer. Services work 
	/// similar to stored procedures, and allow an application developer to write business logic that can be 
	/// shared across multiple data access technologies.
	/// </summary>
	public interface IService
	{
		/// <summary>
		/// Executes a service command.
		/// </summary>
		/// <param name="command">The name of the command to execute.</param>
		void Execute(String command);

		/// <summary>
		/// Executes a service command, with input parameters.
		/// </summary>
		/// <param name="command">The name of the command to execute.</param>
		/// <param name="inputParameters">Any parameter values that may be required by the command.</param>
		void Execute(
			String command, 
			Hashtable inputParameters);

		/// <summary>
		/// Executes a service command, and returns any output parameter values from the command.
		/// </summary>
		/// <param name="command">The name of the command to execute.</param>
		/// <param name="outputParameters">The names of the output parameters from the command.</param>
		/// <returns>A Hashtable of output parameter values.</returns>
		Hashtable ExecuteAndReturn(
			String command, 
			String[] outputParameters);

		/// <summary>
		/// Executes a service command, accepts input parameter values, and returns output parameter values.
		/// </summary>
		/// <param name="command">The name of the command to execute.</param>
		/// <param name="inputParameters">Parameter values that may be required by the command.</param>
		/// <param name="outputParameters">The names of the output parameters from the command.</param>
		/// <returns>A Hashtable of output parameter values.</returns>
		Hashtable ExecuteAndReturn(
			String command, 
			Hashtable inputParameters, 
			String[] outputParameters);
	}
}
