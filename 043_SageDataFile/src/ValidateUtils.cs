using System;
using System.Runtime.InteropServices;
using static tsdb.Exports;

namespace Sage.Data.File {

	/// <summary>
	/// ValidateUtils is a static class for helper methods in the Validate methods of all the OperationFactories.
	/// </summary>
	public class ValidateUtils
	{
		#region constants
		
		// tsio_is_file_corrupt error codes
		private const short IO_VALID = 0;
		private const short IN_USE = 7;
		private const short CORRUPT_DATA = 14;
		#endregion

	    #region Imported functions
#if NATIVE_TSDB // with the native tsdb.dll; otherwise the call goes to its stand-in, imported above
		[DllImport("tsdb.dll", CharSet=CharSet.Ansi)]
		private static extern short tsio_is_file_corrupt(string filename);
#endif

		[System.Runtime.InteropServices.DllImport("kernel32.dll", CharSet = System.Runtime.InteropServices.CharSet.Auto, SetLastError = true)]
		[return: MarshalAs(System.Runtime.InteropServices.UnmanagedType.Bool)]
		private static extern bool GetDiskFreeSpaceEx(String lpDirectoryName, out ulong lpFreeBytesAvailable, out ulong lpTotalNumberOfBytes, out ulong lpTotalNumberOfFreeBytes);
	  #endregion
		#region validate methods
		/// <summary>
		/// Checks if the specified file is corrupt.
		/// </summary>
		public static bool IsCorrupt(string filename)
		{
			// Only CORRUPT_DATA counts as corrupt. A file in use or an unknown code is reported as
			// not corrupt.
			short response = tsio_is_file_corrupt(filename);
			switch (response)
			{
				case IO_VALID:
					return false;
				case IN_USE:
					return false;
				case CORRUPT_DATA:
					return true;
				default:
					return false; // assume not corrupt
			}
		}

		/// <summary>
		/// Checks if the specified file is use.
		/// </summary>
		public static bool InUse(string filename)
		{
			// A missing file is never reported as in use.
			if (System.IO.File.Exists(filename))
			{
				using (FileLock fLock = new FileLock(filename))
				{
					// A file that cannot be locked is reported as in use.
					return (!fLock.Lock());
				}
			}
			else
				return false;
		}

		/// <summary>
		/// Calculates the Free Space available to the user
		/// for the specified path accounting for their quotas, rounded
		/// down to the nearest 65536 bytes (if needed).
		/// </summary>
		/// <param name="path">The directory for testing.</param>
		/// <param name="free">The calcuated free space.</param>
		public static void FreeSpace(string path, out ulong free)
		{
			ulong total;
			ulong totalFree;
			// free is the space available to the calling user, which accounts for quotas.
			if ((free = (ulong)new System.IO.DriveInfo(System.IO.Path.GetFullPath(path)).AvailableFreeSpace) >= 0) // the framework's DriveInfo for kernel32 GetDiskFreeSpaceEx, missing under Mono; it throws on failure
			{
				// round down to the nearest increment of 65536
				ulong mod;
				// Example: 200000 leaves a remainder of 3392, which gives 196608.
				mod = free % 65536;
				free -= mod;
				return;
			}
			else
            {
				// SetLastError on the import lets the error code be read right after the failed
				// call.
				throw new System.ApplicationException(string.Format("GetDiskFreeSpaceEx failed with error {0} for path {1}.",Marshal.GetLastWin32Error(),path));
			}
		}
		#endregion
	}
}
