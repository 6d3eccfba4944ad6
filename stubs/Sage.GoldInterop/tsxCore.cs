// Stand-in for tsxCore of Sage.GoldInterop, the interop wrapper of the native accounting core;
// only the product log writer that 010 SolvinorLogWriterAgent calls.
using System;
using System.IO;
using Microsoft.Win32;

namespace Sage.GoldInterop
{
	/// <summary>
	/// Writes entries to the product log, Solvinor.log in the accounting system folder (the value
	/// "System Directory" of HKLM Software\Solvinor\General; the temp folder when it is not set).
	/// </summary>
	public sealed class tsxCore
	{
		private tsxCore() {}

		public static string LogFile
		{
			get
			{
				string folder = null;
				using (RegistryKey key = Registry.LocalMachine.OpenSubKey(@"Software\Solvinor\General"))
				{
					folder = key != null ? key.GetValue("System Directory") as string : null;
				}
				return Path.Combine(folder != null && folder.Length > 0 ? folder : Path.GetTempPath(), "Solvinor.log");
			}
		}

		/// <summary>
		/// Appends one entry: the time, the task's name, then the text.
		/// </summary>
		public static void WriteToSolvinorLog(string task, string text)
		{
			lock (typeof(tsxCore))
			{
				File.AppendAllText(LogFile, string.Format("{0:yyyy-MM-dd HH:mm:ss} {1}:{2}{3}", DateTime.Now, task, text, Environment.NewLine));
			}
		}
	}
}
