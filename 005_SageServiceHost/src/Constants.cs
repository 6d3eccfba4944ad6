namespace Sage.ServiceHost
{
	using System;
	using System.Globalization;

	/// <summary>
	/// The constants shared by all Sage.ServiceHost projects.
	/// </summary>
	internal sealed class Constants
	{
		/// <summary>
		/// <see cref="String"/>.  The friendly assembly name of Sage.Messaging.  Appears here for efficiency.
		/// </summary>
		public const string TSMessagingInterfaces = "Sage.Core";

		/// <summary>
		/// <see cref="String"/>.  The default type name for a Sage.Messaging.IMessageChannel.  Appears here for efficiency.
		/// </summary>
		public const string IMessageChannel = "Sage.Messaging.IMessageChannel";

		/// <summary>
		/// Default private constructor.
		/// </summary>
		private Constants()
		{
		}

		/// <summary>
		/// Gets the workstation pipe network broadcast message board URI.
		/// </summary>
		/// <value>The workstation pipe network broadcast message board URI.</value>
		public static string WorkstationPipeNetworkBroadcastMessageBoardUri
		{
			get
			{
				return string.Format(CultureInfo.InvariantCulture, "pipe://{0}/NetworkBroadcastMessageBoard.rem", "Sage.ServiceHost.Host.WorkstationPipe");
			}
		}

		/// <summary>
		/// Gets the workstation pipe service host state URI.
		/// </summary>
		/// <value>The workstation pipe service host state URI.</value>
		public static string WorkstationPipeServiceHostStateUri
		{
			get
			{
				// Uses the same workstation pipe as the broadcast board; only the object name
				// ServiceHostState.rem differs.
				return string.Format(CultureInfo.InvariantCulture, "pipe://{0}/ServiceHostState.rem", "Sage.ServiceHost.Host.WorkstationPipe");
			}
		}
	}
}
