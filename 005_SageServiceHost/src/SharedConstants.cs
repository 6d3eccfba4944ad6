using System.Globalization;

namespace Sage.ServiceHost
{
	/// <summary>
	/// The URIs of the host's message boards, which the host and its clients share.
	/// </summary>
	internal sealed class SharedConstants
	{
		private SharedConstants() {}

		public static string WorkstationPipeLocalMessageBoardUri
		{
			get { return string.Format(CultureInfo.InvariantCulture, "pipe://{0}/LocalMessageBoard.rem", "Sage.ServiceHost.Host.WorkstationPipe"); }
		}

		public static string WorkstationPipeServerMessageBoardUri
		{
			get { return string.Format(CultureInfo.InvariantCulture, "pipe://{0}/ServerMessageBoard.rem", "Sage.ServiceHost.Host.WorkstationPipe"); }
		}
	}
}
