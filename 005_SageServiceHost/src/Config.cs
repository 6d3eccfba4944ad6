namespace Sage.ServiceHost
{
	using System.Diagnostics;
	using System.Globalization;

	/// <summary>
	/// Configuration data.
	/// </summary>
	internal sealed class Config
	{
		/// <summary>
		/// Default private constructor.
		/// </summary>
		private Config()
		{
		}

		/// <summary>
		/// Gets the local Proxy.Server pipe name.  This is a shared resource and
		/// includes our process ID so that hosts in different processes do not conflict.
		/// </summary>
		/// <value>The local Proxy.Server pipe name.</value>
		public static string ProxyServerPipeName
		{
			get
			{
				// The process ID makes the name unique per process, e.g. process 4120 gets
				// Sage.ServiceHost.Proxy-4120, so every read in one process gives the same name.
				return string.Format(CultureInfo.InvariantCulture, "Sage.ServiceHost.Proxy-{0}", Process.GetCurrentProcess().Id);
			}
		}
	}
}
