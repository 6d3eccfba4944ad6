using System;
using System.Collections;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using Microsoft.Win32;

namespace Sage.Configuration
{
	public enum SystemModeEnum
	{
		Standalone,
		Personal,
		Client,
		Enterprise
	}

	/// <summary>
	/// Named folders of the installation, resolved through PathRegistrar (tsPath://Name), and the
	/// accounting system's settings, read once from HKLM Software\Solvinor\General (beside
	/// "System Directory") until Refresh.
	/// </summary>
	public sealed class Paths
	{
		private const string GeneralSubKey = @"Software\Solvinor\General";
		private static readonly Hashtable _values = new Hashtable();

		private Paths() {}

		private static string Read(string name)
		{
			lock (_values)
			{
				if (!_values.Contains(name))
				{
					using (RegistryKey key = Registry.LocalMachine.OpenSubKey(GeneralSubKey))
					{
						_values[name] = key != null ? key.GetValue(name) as string : null;
					}
				}
				return (string)_values[name];
			}
		}

		/// <summary>
		/// The shared install folder (tsPath://Shared), where the program's assemblies are.
		/// </summary>
		public static string SharedFolder
		{
			get { return PathRegistrar.ResolveUrl("tsPath://Shared"); }
		}

		/// <summary>
		/// The folder or file a tsPath:// URL names (PathRegistrar.ResolveUrl).
		/// </summary>
		public static string ResolveUrl(string url)
		{
			return PathRegistrar.ResolveUrl(url);
		}

		public static string SharedFolderItem(string item)
		{
			return Path.Combine(SharedFolder, item);
		}

		public sealed class Accounting
		{
			private Accounting() {}

			/// <summary>
			/// Folder of the template data files (&lt;dictionary&gt;.def), tsPath://Accounting.DefaultData.
			/// </summary>
			public static string DefaultDataFolder
			{
				get { return PathRegistrar.ResolveUrl("tsPath://Accounting.DefaultData"); }
			}

			/// <summary>
			/// "Enterprise System Directory": the server's system folder, a UNC or mapped-drive path.
			/// </summary>
			public static string EnterpriseSystemFolder
			{
				get { return Read("Enterprise System Directory"); }
			}
		}

		public sealed class AccountingPaths
		{
			private AccountingPaths() {}

			/// <summary>
			/// Folder of the system text files (TS.APL, TS.NAM, TS.DST, TS.dct.ovr), tsPath://Accounting.Miscellaneous.
			/// </summary>
			public static string MiscellaneousFolder
			{
				get { return PathRegistrar.ResolveUrl("tsPath://Accounting.Miscellaneous"); }
			}

			/// <summary>
			/// "System Mode" (a SystemModeEnum name); Standalone when it is not set.
			/// </summary>
			public static SystemModeEnum SystemMode
			{
				get
				{
					string mode = Read("System Mode");
					return mode != null ? (SystemModeEnum)Enum.Parse(typeof(SystemModeEnum), mode, true) : SystemModeEnum.Standalone;
				}
			}

			/// <summary>
			/// Drops the values read, so the next read sees the registry as it is now.
			/// </summary>
			public static void Refresh()
			{
				lock (_values)
				{
					_values.Clear();
				}
			}
		}
	}


	public sealed class PathUtils
	{
		private PathUtils() {}

		/// <summary>
		/// Windows form of a path: trimmed, '\' separators; null gives an empty string.
		/// </summary>
		public static string Normalize(string path)
		{
			return path != null ? path.Trim().Replace('/', '\\') : string.Empty;
		}

		public static string StripTrailingSlash(string path)
		{
			return path.TrimEnd('\\', '/');
		}

		/// <summary>
		/// The server of the share a drive letter is mapped to ("F:\Data" mapped to \\SRV\Share
		/// gives SRV); this machine's name for a drive that is not mapped, and where there are no
		/// drive mappings (Unix).
		/// </summary>
		public static string ServerNameFromMappedFolder(string folder)
		{
			StringBuilder remote = new StringBuilder(260);
			int length = remote.Capacity;
			if (Environment.OSVersion.Platform != PlatformID.Unix && WNetGetConnection(folder.Substring(0, 2), remote, ref length) == 0)
			{
				return remote.ToString().TrimStart('\\').Split('\\')[0];
			}
			return Environment.MachineName;
		}

		[DllImport("mpr.dll", CharSet = CharSet.Auto)]
		private static extern int WNetGetConnection(string localName, StringBuilder remoteName, ref int length);
	}
}
