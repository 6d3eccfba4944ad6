using System;
using System.Runtime.InteropServices;

// Windows API declarations the message channel proxy calls.
namespace PInvoke
{
	internal sealed class User32
	{
		private const int SM_REMOTESESSION = 0x1000;

		private User32() {}

		/// <summary>
		/// Whether this process runs in a Terminal Services (remote desktop) session; never under
		/// Unix, which has none.
		/// </summary>
		public static bool IsAppServerTerminalServicesSession()
		{
			return Environment.OSVersion.Platform != PlatformID.Unix && GetSystemMetrics(SM_REMOTESESSION) != 0;
		}

		[DllImport("user32.dll")]
		private static extern int GetSystemMetrics(int index);
	}

	internal sealed class WTSapi32
	{
		private WTSapi32() {}

		public enum WTS_INFO_CLASS
		{
			WTSSessionId = 4,
			WTSUserName = 5
		}

		[DllImport("wtsapi32.dll", CharSet = CharSet.Auto, SetLastError = true)]
		public static extern bool WTSQuerySessionInformation(IntPtr server, IntPtr sessionId, WTS_INFO_CLASS infoClass, ref IntPtr buffer, ref int bytesReturned);

		[DllImport("wtsapi32.dll")]
		public static extern void WTSFreeMemory(IntPtr memory);
	}
}
