using System.IO;
using System.Collections;

namespace Sage.ServiceHost
{
	/// <summary>
	/// Interface used to perform various installation activities for a hosted service.
	/// </summary>
	public interface IInstallServiceHost
	{
		/// <summary>
		/// Provides a state saving object to be persisted to the installer stream, used to store installation state.
		/// </summary>
		/// <param name="installContextLogWriter">The installation context log writer.</param>
		/// <param name="installContextParameters">The installation context parameters.</param>
		/// <param name="stateSaver">The state saving object.</param>
		void AfterCommit(TextWriter installContextLogWriter, IDictionary installContextParameters, IDictionary stateSaver);

		/// <summary>
		/// Provides the state saving object retrieved from the host persisted stream.
		/// </summary>
		/// <param name="installContextLogWriter">The installation context log writer.</param>
		/// <param name="installContextParameters">The installation context parameters.</param>
		/// <param name="savedState">The saved state.</param>
		void AfterUninstall(TextWriter installContextLogWriter, IDictionary installContextParameters, IDictionary savedState);
	}
}
