namespace Sage.ServiceHost
{
	/// <summary>
	/// Interface that exposes the state of the ServiceHost.
	/// </summary>
	public interface IServiceHostState
	{
		/// <summary>
		/// Gets a value indicating whether the server is responsive.
		/// </summary>
		/// <value><c>true</c> if server is responsive; otherwise, <c>false</c>.</value>
		bool IsServerResponsive { get; }
	}
}
